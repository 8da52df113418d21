' Handles the engine's key presses: each handler reads the pressed button's KeyOffset as a
' keyboard number, clerk id, condiment list or page code, acts on engine state, and reports back
' through a KEYRETURN_STRUCT whose iRetCode and szText the caller inspects. The two
' keyboard-switch handlers look up a cached keyboard header, record the keyboard to show next in
' m_lNextKeyboard, and only then call SafeInitMainKeyboard. PaymentScreen runs a fixed chain of
' checks, stops at the first result that is not ResultOK, and otherwise ends in PrepareSubTotal.
' DeleteCommideaPRNFiles clears receipt files from every EFT printer pickup folder.
Imports PosLink
Imports EposDatabase
Imports System.Windows.Forms
Imports CustomControl
Imports System.Drawing.Printing


Namespace Global.PosLink
Partial Public Class cEposEngine : Inherits cEngineBase

#Region "Declarations"



#End Region

#Region "Key Press Methods"

    ''' <summary>
    ''' Switches to the standard keyboard numbered by the key's offset. The result is ResultOK
    ''' unless the engine is in condiment mode or no cached header exists for that number. In either
    ''' error case m_lNextKeyboard is left unchanged.
    ''' </summary>
    Public Function Keyboard_KeyAction(ByRef objJournal As CustomControl.CustomJournal, ByRef objKey As KeyboardControl.cButton, ByRef objFromKeyboard As KeyboardControl, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT
        theReturnInfo = New KEYRETURN_STRUCT

        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        Dim lKbdNo As Long = objKey.KeyOffset
        Dim rstKeyBoardHead As cKeyboardHeadRec

        ' The lookup is keyed on both the keyboard type and the number, so a quick-service header
        ' with the same number is not found here. CInt throws OverflowException if KeyOffset is
        ' outside the Integer range.
        rstKeyBoardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.eStandard, CInt(lKbdNo))

        If rstKeyBoardHead IsNot Nothing Then

            ' The condiment-mode refusal returns before m_lNextKeyboard is touched. It also sets
            ' the key's sticky status to off, so the pressed key is not left showing as on.
            If CurrentMode = EngineEnums.eMode.eCondmentMode Then
                theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                theReturnInfo.szText = cUsrTxt.Txt("Not Allowed In Condiment Mode")
                theReturnInfo.bResetFunctionBarPage = False
                If objFromKeyboard IsNot Nothing Then objFromKeyboard.StickyKeyStatus(objKey, CustomControl.Theme.States.eOff)
                Return theReturnInfo
            End If

            ' A header value of -1 means "stay on the current level". For example, a header
            ' holding 5 sets m_lNextKeyboard to 5, while -1 copies the calling keyboard's
            ' KeyboardLevel.
            If rstKeyBoardHead.m_NextKeyboard = -1 Then
                m_lNextKeyboard = objFromKeyboard.KeyboardLevel ' keep current keyboard
            Else
                m_lNextKeyboard = rstKeyBoardHead.m_NextKeyboard
            End If

            ' A header found for number 0 or below still updates m_lNextKeyboard, but no keyboard
            ' is initialised.
            If lKbdNo > 0 Then SafeInitMainKeyboard(lKbdNo, False, True, True, objTrans, 1)

        Else
            ' The number is placed between two translated phrases, giving text such as "Keyboard 7
            ' Not Found" for offset 7.
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            theReturnInfo.szText = cUsrTxt.Txt("Keyboard") & " " & lKbdNo & " " & cUsrTxt.Txt("Not Found")
        End If

        Return theReturnInfo

    End Function

    ''' <summary>
    ''' Tries to delete four fixed receipt file names from each pickup folder that is non-empty and
    ''' exists. bFail is shared across all folders. After the first failed delete, every later
    ''' delete in that folder and in all following folders is skipped. The error box is still shown
    ''' once for each later existing folder. Returns True only when no delete failed.
    ''' </summary>
    Public Function DeleteCommideaPRNFiles() As Boolean

        Dim objEFTDevices As New cEFTDevices
        Dim bFail As Boolean = False

        For Each szPath As String In objEFTDevices.GetAllPrinterPickupFolders

            ' The file names are appended straight onto szPath with no separator, so each folder
            ' path is expected to end with one.
            If Not szPath Is Nothing AndAlso szPath.Length > 0 AndAlso cUtilities.DirectoryExists(szPath) Then
                If bFail = False AndAlso cUtilities.DeleteFile(szPath & "Receipt1.PRN") = False Then
                    bFail = True
                End If
                If bFail = False AndAlso cUtilities.DeleteFile(szPath & "Receipt2.PRN") = False Then
                    bFail = True
                End If
                If bFail = False AndAlso cUtilities.DeleteFile(szPath & "Receipt1.TXT") = False Then
                    bFail = True
                End If
                If bFail = False AndAlso cUtilities.DeleteFile(szPath & "Receipt2.TXT") = False Then
                    bFail = True
                End If
                If bFail Then
                    SafeShowMsgBox("Error", "Failed To Delete " & szPath & "Receipt*.PRN This Disk May Be Corrupt", 50, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            End If

        Next

        Return bFail = False

    End Function

    ''' <summary>
    ''' Quick-service counterpart of Keyboard_KeyAction. It looks up the eQuickService header type
    ''' and has no condiment-mode refusal. It passes False rather than True as the fourth
    ''' SafeInitMainKeyboard argument. A missing header gives the text "Invalid Keyboard" followed
    ''' by the number.
    ''' </summary>
    Public Function KeyboardQuickService_KeyAction(ByRef objKey As KeyboardControl.cButton, ByRef objFromKeyboard As KeyboardControl, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT
        theReturnInfo = New KEYRETURN_STRUCT

        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        Dim lKbdNo As Long = objKey.KeyOffset
        Dim rstKeyBoardHead As cKeyboardHeadRec

        rstKeyBoardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.eQuickService, CInt(lKbdNo))

        If rstKeyBoardHead IsNot Nothing Then
            ' -1 keeps the calling keyboard's level. Any other value becomes the next keyboard,
            ' exactly as in Keyboard_KeyAction.
            If rstKeyBoardHead.m_NextKeyboard = -1 Then
                m_lNextKeyboard = objFromKeyboard.KeyboardLevel ' keep current keyboard
            Else
                m_lNextKeyboard = rstKeyBoardHead.m_NextKeyboard
            End If

            If lKbdNo > 0 Then SafeInitMainKeyboard(lKbdNo, False, True, False, objTrans, 1)

        Else
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            theReturnInfo.szText = cUsrTxt.Txt("Invalid Keyboard") & " " & lKbdNo
        End If

        Return theReturnInfo

    End Function

    ''' <summary>
    ''' The key offset is a clerk id. Pressing the key of the clerk already logged on logs that
    ''' clerk off. Any other id logs on with the id passed as a string. For example, with clerk 3
    ''' logged on, offset 3 logs off and offset 5 logs on "5". With no clerk, lCurrentClerk stays 0,
    ''' so a key with offset 0 takes the logoff path.
    ''' </summary>
    Private Function Clerk_KeyAction(ByRef objJournal As CustomControl.CustomJournal, ByRef objKey As KeyboardControl.cButton, ByVal objFromKeybard As KeyboardControl, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT
        theReturnInfo = New KEYRETURN_STRUCT

        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        Dim lCurrentClerk As Long = 0
        Dim lClerk As Long = 0

        If objCurrentClerk IsNot Nothing Then
            lCurrentClerk = objCurrentClerk.ClerkID
        End If

        lClerk = objKey.KeyOffset

        ' The distinct trace strings passed to LogonLogoff record which branch made the call. The
        ' returned structure is always ResultOK whatever LogonLogoff does.
        If lCurrentClerk = lClerk Then
            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eSecurityLogoff, True, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "Clerk_Keyaction1", objThisEcr, False)
        Else
            LogonLogoff(objJournal, CStr(lClerk), cClerkRec.eLogonType.eSecurityLogon, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "Clerk_Keyaction2", objThisEcr, False)
        End If

        Return theReturnInfo

    End Function

    ''' <summary>
    ''' Selects a condiment list on the transaction item that owns the active condiment session,
    ''' then redraws the condiment keyboard from page 1 for the chosen condiment. With no
    ''' transaction, the result stays ResultOK but carries the NoTransaction text.
    ''' </summary>
    Public Function CondListSelection_KeyAction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKey As KeyboardControl.cButton, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT
        theReturnInfo = New KEYRETURN_STRUCT

        Dim lListSelection As Integer = CInt(objKey.KeyOffset)
        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        If objTrans IsNot Nothing Then

            Dim objPlu As cTransItem = Nothing
            Dim objCond As cCondiment = Nothing

            ' The owning item is located through the active condiment's MainPluKey. If no item is
            ' found, objCond stays Nothing and nothing further happens.
            objPlu = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

            ' SetList is given the key offset as the list number. A Nothing result skips the
            ' keyboard redraw entirely.
            If objPlu IsNot Nothing Then objCond = objPlu.NewCondiments.SetList(lListSelection)

            If objCond IsNot Nothing Then
                ' The journal key of the item's last condiment line is stored on the active
                ' condiment before InitCondimentKeyboard runs, so that key is already in place
                ' when the keyboard is built.
                Dim szKey As String = objTrans.LastCondItemKey(objPlu)
                objTrans.ActiveCondiment.EditLastJournalKey = szKey
                InitCondimentKeyboard(objJournal, objCond, 1, True, True, objCurrentClerk, objTrans)
            End If

        Else
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
            theReturnInfo.szText = cUsrTxt.NoTransaction
        End If

        Return theReturnInfo

    End Function

    ''' <summary>
    ''' Moves the calling keyboard to another page of its current level. lLevel doubles as the
    ''' "redraw" flag: it stays 0 when the target is not allowed, and then nothing is drawn or
    ''' recorded.
    ''' </summary>
    Public Function PageKeys_KeyAction(ByRef objKey As KeyboardControl.cButton, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT = New KEYRETURN_STRUCT

        ' The key offset is cast straight to ePageKeys. An offset that matches no Case leaves
        ' lLevel at 0, so the key does nothing.
        Dim lPageKey As cFunctions.ePageKeys = CType(CInt(objKey.KeyOffset), cFunctions.ePageKeys)
        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        Dim iNewPage As Integer = 0
        Dim lLevel As Long = 0

        If objFromKeyboard IsNot Nothing Then

            Select Case lPageKey
                ' Up and Down take their target from the keyboard's NextPage and PrevPage. The
                ' existence of that page is checked only later, at the combined test below.
                Case cFunctions.ePageKeys.eDown
                    lLevel = objFromKeyboard.KeyboardLevel
                    iNewPage = objFromKeyboard.NextPage
                Case cFunctions.ePageKeys.eUp
                    lLevel = objFromKeyboard.KeyboardLevel
                    iNewPage = objFromKeyboard.PrevPage
                ' Page 1 is treated as a move only when the keyboard is not already on it. This
                ' avoids a redraw and a history entry for a no-op.
                Case cFunctions.ePageKeys.ePage1
                    If objFromKeyboard.CurrentPage <> 1 Then
                        lLevel = objFromKeyboard.KeyboardLevel
                        iNewPage = 1
                    End If
                ' For pages 2 to 21, iNewPage is set even when the page is missing. lLevel then
                ' stays 0, so the later test still blocks the redraw.
                Case cFunctions.ePageKeys.ePage2
                    iNewPage = 2
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage3
                    iNewPage = 3
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage4
                    iNewPage = 4
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage5
                    iNewPage = 5
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage6
                    iNewPage = 6
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage7
                    iNewPage = 7
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage8
                    iNewPage = 8
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage9
                    iNewPage = 9
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage10
                    iNewPage = 10
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage11
                    iNewPage = 11
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage12
                    iNewPage = 12
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage13
                    iNewPage = 13
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage14
                    iNewPage = 14
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage15
                    iNewPage = 15
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage16
                    iNewPage = 16
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage17
                    iNewPage = 17
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage18
                    iNewPage = 18
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage19
                    iNewPage = 19
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage20
                    iNewPage = 20
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
                Case cFunctions.ePageKeys.ePage21
                    iNewPage = 21
                    If objFromKeyboard.HasGotPage(iNewPage) Then
                        lLevel = objFromKeyboard.KeyboardLevel
                    End If
            End Select

            ' Redraws only with a level set and an existing target page. For example, on page 3 of
            ' level 4, pressing ePage2 when page 2 exists records (4, 3) in history and then draws
            ' level 4 page 2.
            If lLevel > 0 AndAlso objFromKeyboard.HasGotPage(iNewPage) Then

                ' The current level and page are pushed onto history before the redraw, so the
                ' position can be returned to. This happens only when the keyboard was itself
                ' added to history or is the default level.
                If objFromKeyboard.AddedToHistory Then
                    AddKeyboardHistoryRec(objFromKeyboard.KeyboardLevel, objFromKeyboard.CurrentPage)
                Else
                    If objFromKeyboard.IsDefaultLevel Then AddKeyboardHistoryRec(objFromKeyboard.KeyboardLevel, objFromKeyboard.CurrentPage)
                End If

                objFromKeyboard.DrawKeyboard(False, lLevel, iNewPage)

            End If

            ' Set only when a keyboard was supplied. With a null keyboard, the structure returns
            ' with this flag at its default.
            theReturnInfo.bResetFunctionBarPage = False

        End If

        Return theReturnInfo

    End Function

    ''' <summary>
    ''' Debug routine until premodifiers are done
    ''' </summary>
    Private Function PaymentScreen(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction,
                                   ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                   ByRef objRearForm As CustomControl.frmRearScreen, Optional ByVal bUnattended As Boolean = False,
                                   Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing,
                                   Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByVal objThisEcr As cECRRec = Nothing) As KEYRETURN_STRUCT

        ' Checks run in a fixed order: clerk security, transaction presence, seating-area
        ' compulsions, general compulsions, then subtotal extra charges. Each check replaces
        ' theReturnInfo, and the first result that is not ResultOK is returned unchanged.
        Dim theReturnInfo As KEYRETURN_STRUCT = New KEYRETURN_STRUCT

        theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK
        theReturnInfo.szText = String.Empty

        ' A null clerk security option stops the payment screen before any transaction check or
        ' compulsion runs.
        If gblOptions.objClerkSecurity Is Nothing Then
            theReturnInfo.szText = cUsrTxt.Txt("No Clerk Security")
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return theReturnInfo
        End If

        If objTrans Is Nothing Then
            theReturnInfo.szText = cUsrTxt.Txt("No Current Transaction")
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return theReturnInfo
        End If

        ' m_ObjBaseForm is passed here, but not to the later checks.
        theReturnInfo = CheckSeatingAreaCompulsons(objJournal, objTrans, objCurrentClerk, objKeyEventArgs,
                                                   objRearForm, bUnattended, m_ObjBaseForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

        If theReturnInfo.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Return theReturnInfo

        theReturnInfo = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk,
                    objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

        If theReturnInfo.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Return theReturnInfo

        theReturnInfo = CheckFunctionSubTotalOps(objJournal, objTrans, False, Nothing, False, objCurrentClerk,
                                                 objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)


        If theReturnInfo.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Return theReturnInfo

        ' objTrans is passed ByRef to the checks above, so it is tested again before
        ' PrepareSubTotal uses it.
        If objTrans Is Nothing Then
            theReturnInfo.szText = cUsrTxt.Txt("No Current Transaction")
            theReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return theReturnInfo
        End If

        ' This is not the total key press  that initiates this function. We don't
        ' want a preview until that is pressed
        PrepareSubTotal(objJournal, gblOptions.szAppPath, True, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm,
                        objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, True, True, False, cLog.eLogType.eNotset)


        ' The value returned is the one from CheckFunctionSubTotalOps. PrepareSubTotal's own
        ' outcome is not captured in it.
        Return theReturnInfo

    End Function

    ''' <summary>
    ''' Auto-applies extra-charge functions before subtotalling. This happens only for attended
    ''' sales, and only when the transaction has no uncorrected service-charge line yet. The result
    ''' is always ResultOK; ExtraCharge_Function's outcome is not examined.
    ''' </summary>
    Private Function CheckFunctionSubTotalOps(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal bFromPluKeyPress As Boolean, ByVal objCurrentPlu As cPluRec,
                                              ByVal bCheckLogoffOnTableXFerFlag As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                              ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay,
                                              ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT

        Dim theReturnInfo As KEYRETURN_STRUCT = New KEYRETURN_STRUCT With {.iRetCode = EngineEnums.eNumRetCode.ResultOK, .szText = String.Empty}

        ' do we have extra charge functions to setup ?

        If bUnattended = False AndAlso objTrans IsNot Nothing AndAlso objTrans.TransactionSaleType = cTransItem.eLineSaleType.eSale Then

            ' Collects every function defined with the FK_EXTRA_CHARGE key type. A null or empty
            ' list means nothing is applied.
            Dim lstMealDealFunctions As ArrayList = New cFunctions().GetFunctionsFromType(cFunctions.FunctionKey.FK_EXTRA_CHARGE)

            If lstMealDealFunctions IsNot Nothing AndAlso lstMealDealFunctions.Count > 0 Then

                ' Any uncorrected service-charge line already present blocks the whole loop. A
                ' second pass, after a charge has been added, therefore applies nothing more.
                Dim colExcludedItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eSvcCharge)

                ' The presence check is done once, before the loop. If several functions carry
                ' AutoApply, each of them is applied in list order.
                If colExcludedItems.Count = 0 Then ' no extra charge setup

                    For Each objFunction As cFunctionsRec In lstMealDealFunctions

                        ' Only functions whose extra-charge flags include AutoApply are applied.
                        ' The others are left for a manual key press.
                        If New FunctionFlags.cExtraCharge(objFunction).GetFlag(FunctionFlags.cExtraCharge.Flags.AutoApply) Then
                            ExtraCharge_Function(objJournal, objTrans, objFunction, objKeyEventArgs, objCurrentClerk, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                        End If

                    Next

                End If

            End If

        End If

        Return theReturnInfo

    End Function


#End Region

End Class
End Namespace
