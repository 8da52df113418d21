' Function-key handlers for the engine: the adjustments screen, loyalty rewards, customer
' transaction history, PLU prefix and suffix toggles, hold/resume by printer group, and editing
' another clerk's settings. Each handler wraps its cFunctionsRec in a FunctionFlags class to read
' the key's configuration. Each one reports back through a fresh KEYRETURN_STRUCT, where iRetCode
' and szText carry any error shown to the user. The handlers share engine state: CurrentMode,
' m_objAdjustmentsRewardKeyboard and m_objJournalSelectMode, and every dialog is owned by
' m_ObjBaseForm and closed by the global dialog timeout. The clerk path runs in order:
' GetSelectedClerkForFunction picks the clerk, the Clerks table and the signed-in clerk are
' updated, RunUDPJob sends the change to other terminals, and OpenDrawerFromFunction may fire a
' drawer.
Imports EposComms.cSerialPortX
Imports EposDatabase
Imports System.Math
Imports System.Drawing.Printing
Imports CustomControl.frmProgress.Job
Imports System.Net.Mail
Imports SoapApis.SoapCore
Imports System.Threading
Imports System.ServiceProcess.ServiceController
Imports Microsoft.VisualBasic.Logging

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase

    ''' <summary>
    ''' Switches the engine into eShowAdjustments mode and re-lays out the screen. Only objTrans and
    ''' objRec are read in the body. With no transaction the mode is left untouched and
    ''' NoTransaction is returned.
    ''' </summary>
    Private Function ShowAdjustments_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                              ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                       ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""
        If objTrans IsNot Nothing Then

            ' The key's flags are handed to the adjustments/reward keyboard so that keyboard can
            ' read this key's settings once the mode is active.
            Dim ShowAdjustmentsFlags As New EposDatabase.FunctionFlags.cShowAdjustments(objRec)
            ' Captured before CurrentMode is overwritten, so SafeDoLayout is told which mode is
            ' being left rather than the new one.
            Dim eOriginalMode As EngineEnums.eMode = CurrentMode

            m_objAdjustmentsRewardKeyboard.m_ShowAdjustmentFlags = ShowAdjustmentsFlags

            ' If the key is pressed while already in eShowAdjustments, storing CurrentMode as the
            ' exit mode would make the screen exit back into itself. eSalesMode is stored instead.
            ' For example, pressing the key from eSalesMode stores eSalesMode, and pressing it
            ' again inside the screen also stores eSalesMode.
            If CurrentMode <> EngineEnums.eMode.eShowAdjustments Then
                m_objAdjustmentsRewardKeyboard.m_eExitToMode = CurrentMode
            Else
                m_objAdjustmentsRewardKeyboard.m_eExitToMode = EngineEnums.eMode.eSalesMode
            End If
            CurrentMode = EngineEnums.eMode.eShowAdjustments

            ' Runs after CurrentMode is set, so the layout is built for eShowAdjustments while
            ' still receiving the previous mode.
            SafeDoLayout(eOriginalMode, objTrans)
        Else
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Branches on the loyalty type configured on the key. eComoCodes fetches the member online and
    ''' shows a dialog whose chosen voucher codes are written back into the customer line's
    ''' StringData1. Every other type asks GetAllowedAdjustments for rewards and opens the rewards
    ''' screen only when at least one exists. For StockLink, the user is first prompted for card
    ''' details when the transaction has none.
    ''' </summary>
    Private Function ShowLoyaltyRewards_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                              ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                       ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""
        If objTrans IsNot Nothing Then

            Dim LoyaltyRewardsFunction As New EposDatabase.FunctionFlags.cLoyaltyRewards(objRec)

            If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                Select Case LoyaltyRewardsFunction.m_eLoyaltyCardType
                    Case EposDatabase.FunctionFlags.cLoyaltyRewards.eLoyaltyType.eComoCodes

                        Dim objComoItem As EposDatabase.cTransItem = Nothing

                        If objTrans IsNot Nothing Then
                            ' When the transaction has no customer line for this type, nothing
                            ' further runs and objReturn is returned as built so far.
                            objComoItem = GetComoCustomer(objTrans)
                        End If

                        If objComoItem IsNot Nothing Then

                            ' The interface record loaded from the app path supplies the URL,
                            ' APIKey and TimeOut used to build the request object.
                            Dim objComo As EposDatabase.cInterfaces.cComoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eInterfaceCOMO, gblOptions.szAppPath)

                            Dim objComoRequests As New cComoRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, _
                            objComo.URL, objComo.APIKey, objComo.TimeOut, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                            ' The lookup uses the card number and source stored on the customer
                            ' line, not any value typed at this key.
                            Dim GetMemberDetailsRes As cComoRequests.cGetMemberDetailsResult = objComoRequests.GetMemberDetails(objComoItem.CardNoUsed, "active", objComoItem.ComoSource)

                            Dim arrMemberAssets() As cComoRequests.cMemerAssetsRec = Nothing

                            ' Rebuilds arrMemberAssets (passed ByRef) from StringData1.
                            ' StringData1 is the same field the OK path below overwrites with
                            ' VoucherCodes, so the dialog receives whatever an earlier visit
                            ' saved.
                            objComoRequests.MakeAssets(objComoItem.StringData1, arrMemberAssets)

                            ' On a lookup error the service's message becomes szText and the
                            ' line's StringData1 is left unchanged.
                            If GetMemberDetailsRes.m_bError Then
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objReturn.szText = GetMemberDetailsRes.m_szError
                            Else
                                Dim frmComoMembers As New frmComoMemberActions(GetMemberDetailsRes, arrMemberAssets)
                                frmComoMembers.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

                                frmComoMembers.ShowDialog(m_ObjBaseForm)

                                ' Any result other than OK keeps the previous voucher codes and
                                ' returns an error with empty text.
                                If frmComoMembers.DialogResult = DialogResult.OK Then
                                    objComoItem.StringData1 = frmComoMembers.VoucherCodes
                                Else
                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                                frmComoMembers.Dispose()
                                frmComoMembers = Nothing
                            End If
                        End If

                    Case Else

                        ' Benefactor rewards need a checked-in benefactor line first. Without one
                        ' the handler returns at once, before any adjustments query.
                        If LoyaltyRewardsFunction.m_eLoyaltyCardType = EposDatabase.FunctionFlags.cLoyaltyRewards.eLoyaltyType.eBenefactor Then
                            If objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eBenefactor) Is Nothing Then
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objReturn.szText = EposDatabase.cUsrTxt.Txt("No Checked In User")

                                Return objReturn
                            End If
                        End If

                        Dim objResult As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, LoyaltyRewardsFunction.m_eLoyaltyCardType)

                        ' An empty result triggers a retry only for StockLink, and only when the
                        ' transaction holds no loyalty card yet. If a card is already present and
                        ' still no rewards come back, the flow falls through to the "No Loyalty
                        ' Rewards" error.
                        If objResult.m_arrAllowedAdjustments.Count = 0 Then
                            If LoyaltyRewardsFunction.m_eLoyaltyCardType = EposDatabase.FunctionFlags.cLoyaltyRewards.eLoyaltyType.eStockLink Then
                                Dim strLoyaltyCard As String = String.Empty

                                Dim objLoyaltyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard()
                                If objLoyaltyInfo IsNot Nothing Then
                                    strLoyaltyCard = objLoyaltyInfo.CardNo
                                End If

                                If strLoyaltyCard.Length = 0 Then
                                    ' Prompts for StockLink card details through the normal
                                    ' loyalty entry path, passing along the journal, clerk, rear
                                    ' display, CCTV and broadcast objects that path may update.
                                    Dim objEnterLoyaltyRes As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, "", -1, False, False, objCurrentClerk, True, objKeyEventArgs, _
                                                      objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)

                                    If objEnterLoyaltyRes.m_bError Then
                                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objReturn.szText = objEnterLoyaltyRes.m_szText
                                    Else
                                        ' The rewards query is repeated because the card just
                                        ' entered can change which adjustments are allowed.
                                        objResult = GetAllowedAdjustments(objTrans, False, LoyaltyRewardsFunction.m_eLoyaltyCardType)
                                    End If
                                End If
                            End If
                        End If

                        ' An error from card entry keeps its own text here. The count decides the
                        ' outcome only when no error has been set.
                        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            If objResult.m_arrAllowedAdjustments.Count > 0 Then
                                ShowAdjustmentRewardsScreen(objTrans)
                            Else
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objReturn.szText = EposDatabase.cUsrTxt.Txt("No Loyalty Rewards")
                            End If
                        End If
                End Select
            End If
        Else
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Browses a customer's purchase history in two levels: a list of transaction headers, then the
    ''' lines of the picked header. The customer is identified by the Offset of the transaction's
    ''' buyer-card line. Without that line the handler stops with "No Customer".
    ''' </summary>
    Private Function CustomerTransactions_Function(ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""
        If objTrans IsNot Nothing Then

            Dim objBuyerLineItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eBuyerCard)
            If objBuyerLineItem IsNot Nothing Then

                ' The request object is built from the terminal record, company and location
                ' codes, web-service credentials, licence and proxy details. It is disposed at the
                ' end whatever the outcome.
                Dim objLoyalty As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                Dim objTransactions As SoapApis.Loyalty.GetCustomerTransactionsResult = objLoyalty.GetCustomerTransactions(objBuyerLineItem.Offset, EposDatabase.cGlobalOptions.GetOption.LocationCode)

                ' A Nothing result means the call itself failed, so the request object's
                ' LastException is shown instead of a service error.
                If objTransactions IsNot Nothing Then
                    If Not objTransactions.m_bError Then

                        If objTransactions.m_arrTransactions IsNot Nothing Then

                            Dim objTran As SoapApis.Loyalty.CustomerTransactionHeader = Nothing
                            ' The header list is rebuilt on every pass because each form is
                            ' disposed after it is shown. After the detail view closes, the list
                            ' appears again. The loop ends only on a non-OK result, a null
                            ' selection, or a detail call that returns Nothing. An error set by a
                            ' detail fetch stays in objReturn through later passes, so it is what
                            ' is returned when the user finally leaves.
                            Do
                                Dim frmList As New frmListSelection
                                frmList.AddCol(1, "XX/XX/XXXXx", EposDatabase.cUsrTxt.Txt("Date"))
                                frmList.AddCol(2, "HH:MM:SSx", EposDatabase.cUsrTxt.Txt("Time"))
                                frmList.AddCol(3, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Location"))
                                frmList.AddCol(4, "9999.99x", cUsrTxt.Txt("Value"))
                                frmList.ShowHeaders = True
                                ' The array supplies the value for the #1 marker in the title,
                                ' here the customer name returned by the service.
                                frmList.Title = EposDatabase.cUsrTxt.Txt("Customer Transactions #1", {objTransactions.m_szCustomerName})

                                Dim objRListItem As CustomControl.RoundedListview.RoundedListViewItem
                                For Each objTranHeader As SoapApis.Loyalty.CustomerTransactionHeader In objTransactions.m_arrTransactions
                                    ' Null entries in the returned array are skipped rather than
                                    ' shown as blank rows.
                                    If objTranHeader IsNot Nothing Then
                                        objRListItem = New CustomControl.RoundedListview.RoundedListViewItem
                                        ' The header object is stored as ItemData, and
                                        ' SelectedItem is cast back to the header type after the
                                        ' dialog closes.
                                        objRListItem.ItemData = objTranHeader
                                        objRListItem.SetItem(1, 1, cUtilities.FormatDate(objTranHeader.m_iTranDay, objTranHeader.m_iTranMonth, objTranHeader.m_iTranYear))
                                        objRListItem.SetItem(2, 1, cUtilities.FormatTime(objTranHeader.m_iTranHour, objTranHeader.m_iTranMin))
                                        objRListItem.SetItem(3, 1, objTranHeader.m_szLocationDesc)
                                        objRListItem.SetItem(4, 1, FormatVal(objTranHeader.m_dSalVal))
                                        frmList.AddItem(objRListItem)
                                    End If
                                Next

                                frmList.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                frmList.ShowDialog(m_ObjBaseForm)

                                Dim eResult As DialogResult = frmList.DialogResult
                                If eResult = DialogResult.OK Then
                                    ' objTran is only reassigned on OK. The check below also
                                    ' requires OK, so a stale header from an earlier pass is never
                                    ' reopened after a cancel.
                                    objTran = CType(frmList.SelectedItem, SoapApis.Loyalty.CustomerTransactionHeader)
                                End If
                                frmList.Dispose()
                                frmList = Nothing

                                If eResult = DialogResult.OK AndAlso objTran IsNot Nothing Then
                                    ' Details are fetched by the header's m_lID, one web call per
                                    ' selection.
                                    Dim objDetailResult As SoapApis.Loyalty.GetCustomerTransactionsDetailResult = objLoyalty.GetCustomerTransactionDetails(objTran.m_lID)
                                    If objDetailResult IsNot Nothing Then
                                        If Not objDetailResult.m_bError Then
                                            If objDetailResult.m_arrDetails IsNot Nothing Then

                                                Dim frmList2 As New frmListSelection
                                                frmList2.AddCol(1, "XXXX", EposDatabase.cUsrTxt.Txt("Qty"))
                                                frmList2.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", EposDatabase.cUsrTxt.Txt("Description"))
                                                frmList2.AddCol(3, "9999.99x", cUsrTxt.Txt("Value"))
                                                frmList2.ShowHeaders = True
                                                frmList2.Title = EposDatabase.cUsrTxt.Txt("Customer Transactions #1", {objTransactions.m_szCustomerName})

                                                For Each objDetail As SoapApis.Loyalty.CustomerTransactionDetail In objDetailResult.m_arrDetails
                                                    If objDetail IsNot Nothing Then
                                                        objRListItem = New CustomControl.RoundedListview.RoundedListViewItem
                                                        objRListItem.ItemData = objDetail
                                                        ' Quantity is passed as the raw number, while the
                                                        ' value column goes through FormatVal like the
                                                        ' header list.
                                                        objRListItem.SetItem(1, 1, objDetail.m_dQty)
                                                        objRListItem.SetItem(2, 1, objDetail.m_szDescription)
                                                        objRListItem.SetItem(3, 1, FormatVal(objDetail.m_dSalVal))
                                                        frmList2.AddItem(objRListItem)
                                                    End If
                                                Next

                                                frmList2.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                                frmList2.ShowDialog(m_ObjBaseForm)
                                                frmList2.Dispose()
                                                frmList2 = Nothing
                                            Else
                                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items")
                                            End If
                                        Else
                                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objReturn.szText = objDetailResult.m_szError
                                        End If
                                    Else
                                        ' Unlike the detail errors above, a Nothing detail result
                                        ' leaves the loop immediately.
                                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objReturn.szText = objLoyalty.LastException
                                        Exit Do
                                    End If
                                Else
                                    ' Cancel, timeout or no selection leaves the loop, returning
                                    ' whatever objReturn already holds.
                                    Exit Do
                                End If
                            Loop

                        Else
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = EposDatabase.cUsrTxt.Txt("No Transactions")
                        End If
                    Else
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = objTransactions.m_szError
                    End If
                Else
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objReturn.szText = objLoyalty.LastException
                End If
                objLoyalty.Dispose()
                objLoyalty = Nothing
            Else
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = EposDatabase.cUsrTxt.Txt("No Customer")
            End If
        Else
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Toggles a PLU prefix configured on the key. Pressing a key whose prefix is already current
    ''' clears it through ResetPrefix. Any other prefix replaces the current one, but only while the
    ''' current modifier number is 1 or less.
    ''' </summary>
    Private Function PrefixPLU_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""

        Dim SetPreFixFunctionFlags As New EposDatabase.FunctionFlags.cPreFixPLU(objRec)

        If objTrans IsNot Nothing Then
            ' Example: with prefix A already current, pressing the A key clears it, and pressing
            ' the B key sets B if the modifier check below passes.
            If Not objTrans.CurrentPreFix = SetPreFixFunctionFlags.Prefix Then
                ' A modifier above 1 blocks setting a prefix, but the toggle-off branch has no
                ' such check, so an active prefix can always be cleared.
                If objTrans.CurrentModifier.ModifierNo <= 1 Then
                    objTrans.SetPreFix(objJournal, SetPreFixFunctionFlags.Prefix)

                Else
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objReturn.szText = EposDatabase.cUsrTxt.Txt("Not Allowed With Modifier")
                End If
            Else 'toggle off the prefixplu functionflags 
                objTrans.ResetPrefix(objJournal)

            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function


    ''' <summary>
    ''' Mirrors PrefixPLU_Function for suffixes. Pressing the key for the current suffix clears it.
    ''' Setting a different suffix is refused while a modifier above 1 is active.
    ''' </summary>
    Private Function SuffixPLU_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""

        Dim suffiFunctionFlags As New EposDatabase.FunctionFlags.cSuffixPLU(objRec)

        If objTrans IsNot Nothing Then
            If Not objTrans.CurrentSuffix = suffiFunctionFlags.Suffix Then
                If objTrans.CurrentModifier.ModifierNo <= 1 Then
                    objTrans.SetSuffix(objJournal, suffiFunctionFlags.Suffix)
                Else
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objReturn.szText = EposDatabase.cUsrTxt.Txt("Not Allowed With Modifier")
                End If
            Else
                objTrans.ResetSuffix(objJournal)
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Dispatches on the key's printer group. A value above 0 holds or resumes items for that
    ''' group, -1 passes the request on to HoldResumeOrder as -1, and any other value toggles a
    ''' journal select mode in which items are picked on the journal instead. HoldResumeOrder
    ''' returning 0 is treated as nothing done, and the message depends on the hold type.
    ''' </summary>
    Private Function HoldResume_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""

        Dim HoldResumeFlags As New EposDatabase.FunctionFlags.cHoldResume(objRec)


        If HoldResumeFlags.m_iPrinterGroup > 0 Then

            ' A non-zero result counts as success and leaves objReturn at its defaults.
            If objTrans.HoldResumeOrder(objJournal, HoldResumeFlags.m_iPrinterGroup, HoldResumeFlags.m_iType, objRearForm) = 0 Then

                Select Case HoldResumeFlags.m_iType
                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eHold
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Hold For Printer Group #1", {HoldResumeFlags.m_iPrinterGroup})

                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eResume
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Resume For Printer Group #1", {HoldResumeFlags.m_iPrinterGroup})

                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eHoldResume
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Hold/Resume For Printer Group #1", {HoldResumeFlags.m_iPrinterGroup})

                    ' Only this branch reports an unknown hold type. In the -1 branch below, an
                    ' unknown type with a 0 result returns with no error text.
                    Case Else
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("Invalid Type Set On Function Key")
                End Select
            End If

        ElseIf HoldResumeFlags.m_iPrinterGroup = -1 Then

            If objTrans.HoldResumeOrder(objJournal, HoldResumeFlags.m_iPrinterGroup, HoldResumeFlags.m_iType, objRearForm) = 0 Then
                Select Case HoldResumeFlags.m_iType
                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eHold
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Hold")

                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eResume
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Resume")

                    Case EposDatabase.FunctionFlags.cHoldResume.eHoldType.eHoldResume
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = EposDatabase.cUsrTxt.Txt("No Items To Hold/Resume")
                End Select
            End If

        Else

            ' With items on the journal, the key toggles eKPHoldUnhold on or off. With an empty
            ' journal, select mode is always forced to None. objReturn is replaced by the result
            ' of HandleJournalSelectModeChange.
            If objTrans.GetJournalItems(objJournal, objRearForm).Count > 0 Then
                If m_objJournalSelectMode.m_eMode = EngineEnums.EnumJournalSelectMode.eKPHoldUnhold Then
                    objReturn = Me.HandleJournalSelectModeChange(objJournal, EngineEnums.EnumJournalSelectMode.None, objTrans)
                Else
                    objReturn = Me.HandleJournalSelectModeChange(objJournal, EngineEnums.EnumJournalSelectMode.eKPHoldUnhold, objTrans)
                End If
            Else
                objReturn = Me.HandleJournalSelectModeChange(objJournal, EngineEnums.EnumJournalSelectMode.None, objTrans)
            End If

        End If

        Return objReturn
    End Function
    ''' <summary>
    ''' Builds a UDP sender for one job and runs it either over TCP or as a send to terminals,
    ''' depending on bTCP. bOnThread and the log type are passed through, and the socket is closed
    ''' as soon as the run call returns. bDontBroadcastUDP goes into the sender's constructor.
    ''' </summary>
    Public Shared Sub RunUDPJob(szAppPath As String, eIRCJob As EposComms.cUDPSender.eIRCJobTypes, szData As String, objThisEcr As EposDatabase.cECRRec, bDontBroadcastUDP As Boolean, bOnThread As Boolean, Optional bTCP As Boolean = False, Optional eLog As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.eNone)
        Dim objUDPSender As New EposComms.cUDPSender(szAppPath, eIRCJob, szData, objThisEcr, bDontBroadcastUDP, 11000, 12000)

        If bTCP Then
            objUDPSender.RunJobTCP(bOnThread, eLog, False, False)
        Else
            objUDPSender.RunJobForTerminals(bOnThread, eLog, False)
        End If

        objUDPSender.CloseSocket()
        objUDPSender = Nothing
    End Sub

    ''' <summary>
    ''' Chooses which clerk a function acts on, returning the ID through lSelectedClerk and the
    ''' outcome through the return value. The signed-in clerk is the default. An engineer clerk is
    ''' forced into all-clerks mode. In all-clerks mode a picker decides: OK gives its
    ''' SelectedOffset, while cancel or missing program info gives 0 and an error.
    ''' </summary>
    Private Function GetSelectedClerkForFunction(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByRef bAllClerks As Boolean, ByRef lSelectedClerk As Long) As KEYRETURN_STRUCT
        Dim lClerkSecurity As Long = 0
        Dim objReturn As New KEYRETURN_STRUCT

        If objCurrentClerk IsNot Nothing Then
            ' With no signed-in clerk and bAllClerks False, lSelectedClerk keeps whatever the
            ' caller passed and the result carries no error.
            lSelectedClerk = objCurrentClerk.ClerkID

            lClerkSecurity = objCurrentClerk.SecurityLevel(gblOptions.cThisECR)

            If objCurrentClerk.EngineerClerk Then
                bAllClerks = True
            End If
        End If

        If bAllClerks Then
            Dim objProgInfo As cRecordset.cProgInfo = GetProgInfo(EposDatabase.cProgramItems.enumProgramOptions.Clerks)
            If objProgInfo IsNot Nothing Then

                ' The picker is widened to the base form's width minus 300 only when that is
                ' larger than its own width. For example, a 1024-wide base form gives 724.
                Dim lWidth As Integer = m_ObjBaseForm.Width - 300
                Dim frmSelectCLerk As New frmSelectProgram(True, m_ObjBaseForm)

                If lWidth > frmSelectCLerk.Width Then
                    frmSelectCLerk.Width = lWidth
                End If

                frmSelectCLerk.SelectedProgram = objProgInfo

                frmSelectCLerk.CurrentMode = frmSelectProgram.eMode.eSelectOffset

                frmSelectCLerk.UserClerkSelection = True
                ' The picker is limited by the signed-in clerk's security level on this terminal,
                ' which is 0 when no clerk is signed in.
                frmSelectCLerk.ClerkSecurityLevel = lClerkSecurity
                frmSelectCLerk.InitList()

                frmSelectCLerk.CancelQuits = True
                frmSelectCLerk.HideDeleteButton = True
                frmSelectCLerk.HideAddNewButton = True

                frmSelectCLerk.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                frmSelectCLerk.ShowDialog(m_ObjBaseForm)

                If frmSelectCLerk.DialogResult = Windows.Forms.DialogResult.OK Then
                    lSelectedClerk = frmSelectCLerk.SelectedOffset
                Else
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    lSelectedClerk = 0
                End If
                frmSelectCLerk.Dispose()
                frmSelectCLerk = Nothing
            Else
                lSelectedClerk = 0
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Fires a drawer chosen by the key's drawer flags. A value of 0 does nothing, and a clerk
    ''' record marked m_bClerkDoesNotOpenDrawer suppresses all firing. eDrawer1 and eDrawer2 set the
    ''' first or second FireDrawer argument, and eDrawer3 sets both. eDrawerSecuritySystem uses the
    ''' clerk record's FiresDrawer(1) and (2), so it fires nothing when objClerkRec is Nothing. The
    ''' other cases still fire without a clerk record.
    ''' </summary>
    Private Sub OpenDrawerFromFunction(iOpenDrawer As EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags, objClerkRec As EposDatabase.cClerkRec, objCurrentClerk As EposDatabase.cClerkRec, objRearDisplay As EposDatabase.cRearDisplay, objThisECR As EposDatabase.cECRRec,
                                       bunattended As Boolean)
        If iOpenDrawer <> 0 Then
            Dim bFireDrawer As Boolean = True
            If objClerkRec IsNot Nothing Then
                If objClerkRec.m_bClerkDoesNotOpenDrawer Then
                    bFireDrawer = False
                End If
            End If

            If bFireDrawer Then

                Select Case iOpenDrawer
                    Case EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawer1
                        FireDrawer(True, False, 0, objCurrentClerk, objRearDisplay, objThisECR)
                    Case EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawer2
                        FireDrawer(False, True, 0, objCurrentClerk, objRearDisplay, objThisECR)
                    Case EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawer3
                        FireDrawer(True, True, 0, objCurrentClerk, objRearDisplay, objThisECR)
                    Case EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags.eDrawerSecuritySystem
                        If objClerkRec IsNot Nothing Then
                            FireDrawer(objClerkRec.FiresDrawer(1), objClerkRec.FiresDrawer(2), 0, objCurrentClerk, objRearDisplay, objThisECR)
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets a clerk edit the terminal, location, payment and cash-drawer settings of a clerk. Only
    ''' the signed-in clerk can be edited unless the key allows all clerks or the signer is an
    ''' engineer. Saved values go to the Clerks table, to the in-memory signed-in clerk when it is
    ''' the same one, and to other terminals over the network, and a drawer may then fire.
    ''' </summary>
    Private Function AllocateClerkSettings_Function(ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, objThisECR As EposDatabase.cECRRec, bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = ""
        objReturn.szText = ""

        Dim objFlags As New EposDatabase.FunctionFlags.cAllocateClerkSettings(objRec)
        Dim bAllClerks As Boolean
        Dim lSelectedClerkID As Long = 0

        If objFlags IsNot Nothing Then
            bAllClerks = objFlags.GetFlag(EposDatabase.FunctionFlags.cAllocateClerkSettings.Flags.eAllClerks)
        End If

        objReturn = GetSelectedClerkForFunction(objCurrentClerk, bAllClerks, lSelectedClerkID)

        ' Both a positive ID and an OK result are needed. A cancelled picker returns 0 with an
        ' error, so the settings dialog never opens for it.
        If lSelectedClerkID > 0 AndAlso objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            Dim frmAllocateClerkSettings As New frmAllocateClerkSettings(lSelectedClerkID)

            frmAllocateClerkSettings.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmAllocateClerkSettings.ShowDialog(m_ObjBaseForm)
            If frmAllocateClerkSettings.DialogResult = System.Windows.Forms.DialogResult.OK Then

                Dim iOpenDrawer As EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags = 0
                If objFlags IsNot Nothing Then
                    iOpenDrawer = objFlags.m_iOpensDrawer
                End If

                ' The ID is re-read from the dialog, so the clerk actually saved is the one chosen
                ' there, which may differ from the one it opened with.
                lSelectedClerkID = frmAllocateClerkSettings.SelectedClerk

                Dim objClerk As New EposDatabase.cClerk
                Dim objFoundClerkRec As EposDatabase.cClerkRec = Nothing

                ' Opening the record, finding a row, and the Update call must all succeed. Any
                ' failure sets an error and skips the in-memory sync, broadcast and drawer steps
                ' below.
                If objClerk.Open("Select * From Clerks Where ClerkID=" & lSelectedClerkID, False) Then
                    If Not objClerk.EOF Then
                        objClerk.Edit()
                        objClerk.SetFields("OnlyAllowedOnEcr", frmAllocateClerkSettings.OnlyAllowedOnEcr)
                        objClerk.SetFields("OnlyAllowedOnPosLocation", frmAllocateClerkSettings.OnlyAllowedOnPosLocation)
                        objClerk.SetFields("PaymentOnlyOnECR", frmAllocateClerkSettings.PaymentOnlyOnECR)
                        objClerk.SetFields("CashDrawer", frmAllocateClerkSettings.CashDrawer)

                        If objClerk.Update() Then
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        Else
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    Else
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                Else
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If

                ' Closed on every path, including when the open failed.
                objClerk.Close()

                If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    If objCurrentClerk IsNot Nothing Then
                        ' Only the signed-in clerk's in-memory record is patched, so the new
                        ' restrictions apply to the current session without reloading.
                        If objCurrentClerk.ClerkID = lSelectedClerkID Then
                            objCurrentClerk.OnlyAllowedOnEcr = frmAllocateClerkSettings.OnlyAllowedOnEcr
                            objCurrentClerk.OnlyAllowedOnPosLocation = frmAllocateClerkSettings.OnlyAllowedOnPosLocation
                            objCurrentClerk.PaymentOnlyOnECR = frmAllocateClerkSettings.PaymentOnlyOnECR
                            objCurrentClerk.CashDrawer = frmAllocateClerkSettings.CashDrawer
                        End If
                    End If

                    ' The cached record supplies the drawer-suppression flag and the FiresDrawer
                    ' values used by OpenDrawerFromFunction. It may be Nothing, which that method
                    ' checks for.
                    objFoundClerkRec = objClerk.FindCache(lSelectedClerkID)

                    ' The same four values saved to the table are packed for other terminals. Note
                    ' that the argument order here differs from the SetFields order above.
                    Dim szUDPData As String = EposComms.cUDPSender.FormatSetClerkSettings(lSelectedClerkID, frmAllocateClerkSettings.OnlyAllowedOnEcr, frmAllocateClerkSettings.CashDrawer,
                                                                                          frmAllocateClerkSettings.OnlyAllowedOnPosLocation, frmAllocateClerkSettings.PaymentOnlyOnECR)

                    ' Sent with bTCP True and bOnThread False. The global eDontSendClerkChangedMsg
                    ' flag is passed as bDontBroadcastUDP.
                    RunUDPJob(gblOptions.szAppPath, EposComms.cUDPSender.eIRCJobTypes.eSetClerkSettings, szUDPData, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontSendClerkChangedMsg), False, True, EposDatabase.cLog.eLogType.eClerksP)

                    If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        OpenDrawerFromFunction(objFlags.m_iOpensDrawer, objFoundClerkRec, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
                    End If
                End If
            Else
                ' Cancelling the settings dialog is reported as an error with no text, and nothing
                ' is written.
                objReturn.bResetFunctionBarPage = False
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If

            frmAllocateClerkSettings.Dispose()
            frmAllocateClerkSettings = Nothing
        End If

        Return objReturn
    End Function

End Class
