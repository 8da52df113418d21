' Handles a loyalty balance enquiry on the engine, along with the device events that reach it from
' the biometric reader, the printer error monitor, the keyboard wedge and the customer rear
' screen. CheckLoyaltyPoints_Function takes a card number from the keypad, or asks for one, and
' then branches on the scheme type set in the function's flags. It builds a message, echoes a
' balance line to the rear display and rear form, and offers a Print button when a receipt printer
' is configured. The event handlers work from shared engine state such as CurrentMode,
' m_objTerminalLock, PrinterErrorsShown and the biometric BioScanningEnabled switch.
' InitRearScreen, InitRearScreenProperties and CloseRearScreen own the m_objRearForm field: it is
' created on demand, sized to the second monitor and cleared before it is closed.
Imports PosLink
Imports EposDatabase
Imports System.Math
Imports System.Security.Cryptography
Imports CustomControl
Imports GlobalSettings
Imports System.Threading


Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Returns ResultOK unless one of the scheme branches records an error. The 5 loyalty request
    ''' object is built before any branch runs, but only the e5 branch uses it. Each scheme lays out
    ''' its own message; CDS and Givex also write to the rear display and rear form and can print.
    ''' </summary>
    Private Function CheckLoyaltyPoints_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal szKeyPadValue As String, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim szCardNo As String = String.Empty
        Dim rCheckLoyaltyReturn As New KEYRETURN_STRUCT
        ' The struct starts as success. If the prompt gives back an empty card number, or an
        ' unattended call has none, nothing else runs and OK is returned with empty text.
        rCheckLoyaltyReturn.iRetCode = eNumRetCode.ResultOK
        rCheckLoyaltyReturn.szText = String.Empty

        Dim objFlag As New EposDatabase.FunctionFlags.cCheckLoyaltyBalance(objRec)

        szCardNo = cUtilities.StringtoString(szKeyPadValue)

        Dim objLoyatyIfaceInfo As cInterfaces.c5LoyaltyInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eLoyalty5, gblOptions.szAppPath)

        Dim objLoyalty As New c5LoyaltyRequests(gblOptions.cThisECR.EcrNo, gblOptions.szAppPath, objLoyatyIfaceInfo.URL, objLoyatyIfaceInfo.UserName, objLoyatyIfaceInfo.Password, objLoyatyIfaceInfo.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
        Dim UserProfileReturn As c5LoyaltyRequests.cUserProfileResult = Nothing
        ' The show-full-points flag is read once and passed to every card prompt.
        Dim bShowFullPoints As Boolean = objFlag.GetFlag(FunctionFlags.cCheckLoyaltyBalance.Flags.eShowFullPoints)

        ' A prompt appears only when the keypad gave no number and someone is at the till; an
        ' unattended call never prompts.
        If (szCardNo.Length = 0) AndAlso (bUnattended = False) Then

            Select Case objFlag.m_eLoyaltyType

                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eCDS
                    ' The CDS, Atreemo, PlayTech Neon and 5 schemes share the same prompt and
                    ' differ only in the card type passed for reading.
                    szCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bShowFullPoints, cMagCardConfig.eNumCardTypes.eCDS).m_szCardNo
                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eAtreemo
                    szCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bShowFullPoints, cMagCardConfig.eNumCardTypes.eAtreemo).m_szCardNo
                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.ePlayTechNeon
                    szCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bShowFullPoints, cMagCardConfig.eNumCardTypes.ePlayTechNeon).m_szCardNo
                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eGivex
                    Dim bAllowCancel As Boolean = False
                    ' Givex has its own prompt; cancelling is not allowed here.
                    Dim rGetGivexCardResult As cGetCardTypeResult = PromptForGivexNumber(bAllowCancel, False, bUnattended, bShowFullPoints)

                    If rGetGivexCardResult.m_bError = False Then
                        szCardNo = rGetGivexCardResult.m_szCardNo
                    Else
                        ' If the Givex prompt fails, szCardNo stays empty, so the second Select is
                        ' skipped and this error is what gets returned.
                        rCheckLoyaltyReturn.iRetCode = eNumRetCode.ResultError
                        rCheckLoyaltyReturn.szText = rGetGivexCardResult.m_szError
                    End If

                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.e5
                    szCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bShowFullPoints, cMagCardConfig.eNumCardTypes.e5).m_szCardNo

                Case Else
                    ' Any other scheme type is prompted as a CDS card, but the second Select has
                    ' no Case Else, so no enquiry is made for it.
                    szCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bShowFullPoints, cMagCardConfig.eNumCardTypes.eCDS).m_szCardNo

            End Select

        End If

        If szCardNo.Length > 0 Then

            Select Case objFlag.m_eLoyaltyType

                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eCDS

                    ' A CDS lookup has three failure results: no result object ("Failed To Get
                    ' Card Details"), a result flagged IsError (its ErrorMessage), and a card with
                    ' no customer details ("No Customer Details").
                    Dim objResult As cPosLinkLoyaltyRequests.GetCardDetailsResult = GetCardDetails(szCardNo, False, False, objCurrentClerk, bUnattended)
                    If Not objResult Is Nothing Then
                        If objResult.IsError = False Then
                            Dim szMessageLines As String = String.Empty
                            If Not (objResult.LoyaltyCard.CustomerDetails Is Nothing) Then

                                ' The name line joins only the parts that are present, with a
                                ' space after Title and Forename. For example, Title "Mr", an
                                ' empty Forename and Surname "Smith" give "Mr Smith". A newline is
                                ' added even when all three parts are empty.
                                If Not String.IsNullOrEmpty(objResult.LoyaltyCard.CustomerDetails.Title) AndAlso objResult.LoyaltyCard.CustomerDetails.Title.Length > 0 Then
                                    szMessageLines &= objResult.LoyaltyCard.CustomerDetails.Title & " "
                                End If
                                If Not String.IsNullOrEmpty(objResult.LoyaltyCard.CustomerDetails.Forename) AndAlso objResult.LoyaltyCard.CustomerDetails.Forename.Length > 0 Then
                                    szMessageLines &= objResult.LoyaltyCard.CustomerDetails.Forename & " "
                                End If
                                If Not String.IsNullOrEmpty(objResult.LoyaltyCard.CustomerDetails.Surname) AndAlso objResult.LoyaltyCard.CustomerDetails.Surname.Length > 0 Then
                                    szMessageLines &= objResult.LoyaltyCard.CustomerDetails.Surname
                                End If
                                szMessageLines &= vbNewLine

                                If Not objResult.LoyaltyCard.SchemeDetails Is Nothing Then
                                    ' The points line is shown only for the two points-based
                                    ' scheme types; the cash schemes add a "Current Balance" line
                                    ' further down instead.
                                    Select Case objResult.LoyaltyCard.SchemeDetails.LoyaltySchemeType
                                        Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.SpendReachesXGetXPoints, cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.Points
                                            szMessageLines &= cUsrTxt.Txt("Points") & " = " & CStr(objResult.LoyaltyCard.CustomerDetails.LoyaltyPoints) & vbNewLine
                                    End Select
                                End If

                                Dim dCurrentBalance As Double = objResult.LoyaltyCard.CustomerDetails.CashValue
                                ' Available spend starts as the card's cash value. Each of the
                                ' rules below may replace it, and if SchemeDetails is Nothing it
                                ' stays as the cash value.
                                Dim dAvailableSpend As Double = objResult.LoyaltyCard.CustomerDetails.CashValue
                                Dim bAvailableSpendAvailable As Boolean = True

                                Dim szLine1Text As String = String.Empty
                                Dim szLine2Text As String = String.Empty

                                If Not objResult.LoyaltyCard.SchemeDetails Is Nothing Then
                                Select Case objResult.LoyaltyCard.SchemeDetails.LoyaltySchemeType
                                    Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.Points
                                        ' Points convert to money at the scheme's redemption
                                        ' value, rounded to 2 places. For example, 250 points ×
                                        ' 0.01 = 2.50.
                                        dAvailableSpend = Math.Round(objResult.LoyaltyCard.CustomerDetails.LoyaltyPoints * objResult.LoyaltyCard.SchemeDetails.RedValue, 2)
                                        szLine1Text = cUsrTxt.Txt("Points Balance")
                                        szLine2Text = CStr(objResult.LoyaltyCard.CustomerDetails.LoyaltyPoints)
                                    Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.SpendReachesXGetXPoints
                                        dAvailableSpend = Math.Round(objResult.LoyaltyCard.CustomerDetails.LoyaltyPoints * objResult.LoyaltyCard.SchemeDetails.RedValue, 2)
                                        szLine1Text = cUsrTxt.Txt("Points Balance")
                                        szLine2Text = CStr(objResult.LoyaltyCard.CustomerDetails.LoyaltyPoints)
                                    Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.CashLess
                                        szMessageLines &= cUsrTxt.Txt("Current Balance") & " = " & FormatVal(objResult.LoyaltyCard.CustomerDetails.CashValue) & vbNewLine
                                        szLine1Text = cUsrTxt.Txt("Cash Balance")
                                        szLine2Text = FormatVal(objResult.LoyaltyCard.CustomerDetails.CashValue)
                                    Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.CashLessAdjusmentsAtZeroBalance
                                        szMessageLines &= cUsrTxt.Txt("Current Balance") & " = " & FormatVal(objResult.LoyaltyCard.CustomerDetails.CashValue) & vbNewLine
                                        szLine1Text = cUsrTxt.Txt("Cash Balance")
                                        szLine2Text = FormatVal(objResult.LoyaltyCard.CustomerDetails.CashValue)
                                End Select

                                ' A negative figure with a daily tolerance set is replaced by the
                                ' day's debit value. This also stops the max-daily-spend rule
                                ' below from overriding it.
                                If dAvailableSpend < 0 Then
                                    If objResult.LoyaltyCard.SchemeDetails.CashDailyTolerance <> 0 Then
                                        dAvailableSpend = objResult.LoyaltyCard.CustomerDetails.DailyDebitValue
                                        bAvailableSpendAvailable = False
                                    End If
                                End If

                                ' This runs after the tolerance rule, so a daily allowance always
                                ' wins. For example, a cash value of -5 plus a daily credit of 20
                                ' gives 15. It also turns off the max-daily-spend rule.
                                If objResult.LoyaltyCard.SchemeDetails.CashDailyAllowance <> 0 Then
                                    dAvailableSpend = objResult.LoyaltyCard.CustomerDetails.CashValue + objResult.LoyaltyCard.CustomerDetails.DailyCreditValue
                                    bAvailableSpendAvailable = False
                                End If

                                ' When neither daily rule applied and a daily maximum is set, that
                                ' limit replaces the figure worked out above. For example, 50 -
                                ' 32.50 spent today = 17.50.
                                If bAvailableSpendAvailable Then
                                    If objResult.LoyaltyCard.SchemeDetails.MaxDailySpend <> 0 Then dAvailableSpend = objResult.LoyaltyCard.SchemeDetails.MaxDailySpend - objResult.LoyaltyCard.CustomerDetails.TotalSpendToday
                                End If
                                End If

                                ' The figure shown never goes below zero. For example, a daily
                                ' maximum of 50 with 60 already spent shows 0.00.
                                If dAvailableSpend < 0 Then dAvailableSpend = 0

                                szMessageLines &= cUsrTxt.Txt("Available To Spend Today") & " = " & FormatVal(dAvailableSpend) & vbNewLine

                                If szMessageLines.Length > 0 Then
                                    Dim szPrintButton As String = String.Empty
                                    Dim objDisplayLines As cRearDisplayLines
                                    ' The Print button appears only when a receipt printer number
                                    ' is configured; otherwise the second button caption stays
                                    ' empty.
                                    If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                                        szPrintButton = cUsrTxt.Txt("Print")
                                    End If

                                    If Not objRearDisplay Is Nothing Then
                                        objDisplayLines = New cRearDisplayLines
                                        ' The rear display and rear form both get the same
                                        ' label-and-value line. If there are no scheme details,
                                        ' both texts are empty.
                                        objDisplayLines.AddLine1WithValue(szLine1Text & " " & szLine2Text, String.Empty, 0, 0D, False, False)
                                        objRearDisplay.AddDisplayLines(objDisplayLines)
                                    End If
                                    If Not objRearForm Is Nothing Then
                                        objRearForm.AddLine1WithValue(szLine1Text & " " & szLine2Text, String.Empty, 0, 0, False, frmRearScreen.eLineType.eLine1)
                                    End If
                                    ' Unattended runs skip the popup entirely because AndAlso
                                    ' short-circuits. Printing happens only when the second
                                    ' (Print) button is chosen.
                                    If (bUnattended = False) AndAlso (SafeShowMsgBox(cUsrTxt.Txt("Loyalty Info"), szMessageLines, 30, cUsrTxt.Txt("OK"), szPrintButton, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2) Then
                                        Dim objLoyaltyInfo As cTransactionItems.cLoyaltyInfo = Nothing
                                        Dim objLocalJournal As CustomJournal = Nothing
                                        Dim objLocalTrans As cTransaction = Nothing

                                        ' Fresh local journal and transaction variables are passed
                                        ' ByRef in place of the caller's, to build the loyalty
                                        ' info used for the statement.
                                        objLoyaltyInfo = InitTransactionLoyalty(objLocalJournal, objLocalTrans, objResult, False, objCurrentClerk, objKeyEventArgs, Nothing, False, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                                        Dim objPrintDoc As cPrintDocument = Nothing

                                        ' The statement goes to this terminal's receipt printer
                                        ' with a new print document; the caller's transaction is
                                        ' passed along.
                                        cPrinting.PrintLoyaltyStatement(objPrintDoc, objLoyaltyInfo, True, gblOptions.cThisECR.ReceiptPrinter, objTrans, objCurrentClerk, gblOptions.cThisECR)
                                    End If
                                End If
                            Else
                                rCheckLoyaltyReturn.iRetCode = eNumRetCode.ResultError
                                rCheckLoyaltyReturn.szText = "No Customer Details"
                            End If

                        Else
                            rCheckLoyaltyReturn.iRetCode = eNumRetCode.ResultError
                            rCheckLoyaltyReturn.szText = objResult.ErrorMessage
                        End If
                    Else
                        rCheckLoyaltyReturn.iRetCode = eNumRetCode.ResultError
                        rCheckLoyaltyReturn.szText = "Failed To Get Card Details"
                    End If


                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eGivex

                    Dim rReturn As New KEYRETURN_STRUCT
                    ' Givex comms must initialise first. If it does not return ResultOK, the
                    ' branch stops and rCheckLoyaltyReturn keeps its earlier value.
                    rReturn = InitGiveEx()
                    If rReturn.iRetCode = eNumRetCode.ResultOK Then

                        Dim objBalance As New cGivexComms.cBalanceEnquiry
                        objBalance.CardNo = szCardNo

                        ' The balance request object is passed to MakeRequest, and its
                        ' PointsBalance is read after the call.
                        Dim objResult As cGivexComms.cMakeRequestResult = Me.m_objGivexServ.MakeRequest(objBalance)
                        If objResult.m_bError = True Then
                            With rCheckLoyaltyReturn
                                .iRetCode = eNumRetCode.ResultError
                                .szText = objResult.m_szError
                                ' The error title shows only the masked card number.
                                .szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card #1", cUtilities.MaskCard(szCardNo))
                            End With
                        Else

                            If Not objRearDisplay Is Nothing Then
                                Dim objDisplayLines As New cRearDisplayLines
                                objDisplayLines.AddLine1WithValue("Points Balance " & CStr(objBalance.PointsBalance), String.Empty, 0, 0D, False, False)
                                objRearDisplay.AddDisplayLines(objDisplayLines)
                            End If
                            If Not objRearForm Is Nothing Then
                                objRearForm.AddLine1WithValue("Points Balance " & CStr(objBalance.PointsBalance), String.Empty, 0, 0, False, frmRearScreen.eLineType.eLine1)
                            End If


                            Dim szPrintButton As String = String.Empty
                            Dim szMessageLines As String = cUsrTxt.Txt("Points = #1", CStr(objBalance.PointsBalance))
                            If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                                szPrintButton = cUsrTxt.Txt("Print")
                            End If
                            If (bUnattended = False) AndAlso (SafeShowMsgBox(cUsrTxt.Txt("Loyalty Info"), szMessageLines, 30, cUsrTxt.Txt("OK"), szPrintButton, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2) Then
                                ' Printing uses the document lines supplied by the same balance
                                ' request object.
                                cPrinting.PrintGivex(Nothing, objBalance.PrintDocLines(), gblOptions.cThisECR.ReceiptPrinter, objCurrentClerk, gblOptions.cThisECR)
                            End If

                        End If

                    End If


                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.eAtreemo

                    ' The Atreemo lookup gets only the card, clerk, key args, unattended flag and
                    ' terminal record; its other arguments are Nothing or False. Its result is
                    ' shown without a print option or any rear display output.
                    Dim objAtreemoResult As cAtreemoRequests.cGetCustomerResult = GetAtreemoLoyaltyDetails(szCardNo, Nothing, objCurrentClerk, Nothing, Nothing, objKeyEventArgs, bUnattended, False, Nothing, Nothing, Nothing, objThisEcr)
                    If objAtreemoResult.m_bError = False Then
                        Dim szMessageLines As String = cUsrTxt.Txt("Points") & " = " & CStr(objAtreemoResult.m_lPointBalance) & vbNewLine
                        szMessageLines &= cUsrTxt.Txt("Cash Balance") & " = " & FormatVal(objAtreemoResult.m_dCashBalance)
                        If bUnattended = False Then
                            SafeShowMsgBox(cUsrTxt.Txt("Loyalty Info"), szMessageLines, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        With rCheckLoyaltyReturn
                            .iRetCode = eNumRetCode.ResultError
                            .szText = objAtreemoResult.m_szError
                        End With
                    End If

                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.e5

                    ' If the 5 profile call returns Nothing, the branch ends with no message and
                    ' OK is returned.
                    UserProfileReturn = objLoyalty.UserProfile(szCardNo)

                    If UserProfileReturn IsNot Nothing Then
                        If UserProfileReturn.m_bError Then
                            With rCheckLoyaltyReturn
                                .iRetCode = eNumRetCode.ResultError
                                .szText = UserProfileReturn.m_szError
                                .szMsgBoxTitleText = cUsrTxt.Txt("5 Loyalty Error: #1", cUtilities.MaskCard(szCardNo))
                            End With
                        Else
                            Dim szMessageLines As String = cUsrTxt.Txt("Points") & " = " & CStr(UserProfileReturn.m_iAvailableBalance) & vbNewLine
                            ' The cash figure is the available points times the point value. For
                            ' example, 400 × 0.005 = 2.00.
                            szMessageLines &= cUsrTxt.Txt("Cash Balance") & " = " & FormatVal(UserProfileReturn.m_iAvailableBalance * UserProfileReturn.m_dPointValue)
                            If bUnattended = False Then
                                SafeShowMsgBox(cUsrTxt.Txt("Loyalty Info"), szMessageLines, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    End If

                Case FunctionFlags.cCheckLoyaltyBalance.eLoyaltyType.ePlayTechNeon

                    ' PlayTech Neon handling is passed on to EnterPlaytechNeonCustomerDetails with
                    ' the caller's journal and transaction. This method only copies back its error
                    ' text and title.
                    Dim rCustomResults As cEnterLoyaltyDetailsResult = EnterPlaytechNeonCustomerDetails(objJournal, objTrans, szCardNo, 0, True, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, objThisEcr, False, objFlag.GetFlag(FunctionFlags.cCheckLoyaltyBalance.Flags.eShowFullPoints))
                    If rCustomResults.m_bError Then
                        With rCheckLoyaltyReturn
                            .iRetCode = eNumRetCode.ResultError
                            .szText = rCustomResults.m_szText
                            .szMsgBoxTitleText = rCustomResults.m_szMsgBoxTitleText
                        End With
                    End If

            End Select

        End If

        Return rCheckLoyaltyReturn

    End Function

    ''' <summary>
    ''' On a reported DLL error the biometric reader is restarted, with log entries written before
    ''' and after the restart.
    ''' </summary>
    Private Sub m_objBioMetricInstance_OnDLLError(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_objBioMetricInstance.OnDLLError

        If e.HasError = True Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eOther, "Restart BioMetrics - Started")
            RestartBioMetrics(False, Nothing)
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eOther, "Restart BioMetrics - Ended")
        End If
    End Sub

    ''' <summary>
    ''' Any fingerprint read wakes the base form, even when the terminal is locked. A logon or
    ''' logoff is tried only when the terminal is unlocked and the engine is not busy.
    ''' </summary>
    Private Sub m_objBioMetricInstance_OnFingerPrintRead(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_objBioMetricInstance.OnFingerPrintRead

        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.HideScreenSaver()
            m_ObjBaseForm.ResetActivity()
        End If

        If (m_objTerminalLock Is Nothing) OrElse (m_objTerminalLock.TerminalLocked = False) Then

            ' A suspended terminal, a payment in progress, condiment or PLU-options mode, a
            ' pending table move or a key still being handled all cause the read to be ignored.
            If (Not m_objSuspendTerminal Is Nothing) OrElse (ProcessingPaymentCount > 0) OrElse (CurrentMode = eMode.eCondmentMode) OrElse (CurrentMode = eMode.ePluOptions) OrElse (Not MoveFromTable Is Nothing) OrElse HandleKeyCount > 0 Then

                'cant logout/in while a newdle is in place

            Else

                ' -1 marks that no clerk is logged on. It can never equal a matched ClerkID,
                ' because only IDs of 1 or more reach the comparison.
                Dim iCurrentClerk As Long = -1
                If gblOptions.objCurrentClerk IsNot Nothing Then
                    iCurrentClerk = gblOptions.objCurrentClerk.ClerkID
                End If
                ' Scanning is switched off while this read is handled so a second read cannot
                ' start, and it is switched back on at the end of this block.
                m_objBioMetricInstance.BioScanningEnabled = False

                ' A ClerkID below 1 means no clerk was matched. The popup title includes the
                ' reader's version, and the body is either the error text or the reader's message.
                If e.ClerkID < 1 Then
                    Dim szTitle As String = "Biometric v" & CStr(e.VersionNo) & " Error"
                    If (e.HasError = True) Then
                        SafeShowMsgBox(cUsrTxt.Txt(szTitle), cUsrTxt.Txt("FingerPrint Error") & " " & e.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt(szTitle), cUsrTxt.Txt(e.Message), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If

                Else
                    If CanClerkOnOffMode(True) Then

                        'can go on/off ? clerk on or off, already logged on , or different clerk logged on
                        If iCurrentClerk = e.ClerkID Then

                            ' A read from the clerk already logged on calls LogonLogoffCommand
                            ' with an empty ID and the eBiometric type.
                            LogonLogoffCommand(m_ObjJournal, String.Empty, cClerkRec.eLogonType.eBiometric, True, False, True, False, False, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "OnFingerPrintRead1", gblOptions.cThisECR, False)

                        Else
                            ' A read from a different clerk logs that clerk on by ID. The finger
                            ' read is recorded against the business date only when the command
                            ' succeeds.
                            If LogonLogoffCommand(m_ObjJournal, e.ClerkID.ToString, cClerkRec.eLogonType.eBiometricLogon, True, False, True, False, False, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "OnFingerPrintRead2", gblOptions.cThisECR, False) Then
                                Dim objBioConsent As New cBioConsent
                                objBioConsent.LogFingerRead(e.ClerkID, gblOptions.cThisECR.BusinessDate)
                            End If
                        End If

                    End If
                End If

                m_objBioMetricInstance.BioScanningEnabled = True

            End If
        End If
    End Sub

    Private Sub m_objPrinterErrors_OnErrorComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objPrinterErrors.OnErrorComplete
        ' PrinterErrorsShown is True only between the error monitor's start and complete events.
        PrinterErrorsShown = False
    End Sub

    Private Sub m_objPrinterErrors_OnErrorStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objPrinterErrors.OnErrorStart
        ' An error starting also wakes the base form so the error can be seen.
        PrinterErrorsShown = True
        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.HideScreenSaver()
            m_ObjBaseForm.ResetActivity()
        End If
    End Sub

    ''' <summary>
    ''' Unclaimed wedge characters go to the numeric keyboard only in menu mode; in every other mode
    ''' they are dropped.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs) Handles m_objKeyboardInstance.OnUnhandledData
        Dim iCurrentMode As EngineEnums.eMode = CurrentMode
        Select Case iCurrentMode
            Case EngineEnums.eMode.eMenu
                NumericKeyboard.HandleChar(e.UnhandledData)
        End Select
    End Sub

    Private Sub m_objPrinterErrors_OnStatusChange(ByVal sender As Object, ByVal e As cPrinterErrors.PrinterErrorEventArgs) Handles m_objPrinterErrors.OnStatusChange
        If e.Status IsNot Nothing Then
            Dim bLockPOS As Boolean = False
            ' Paper low, paper out and cover open are the only statuses that can lock the till.
            If e.Status.m_eStatus = cPrintDocument.eNumPrinterPaperStatus.ePaperLow Then bLockPOS = True
            If e.Status.m_eStatus = cPrintDocument.eNumPrinterPaperStatus.ePaperOut Then bLockPOS = True
            If e.Status.m_eStatus = cPrintDocument.eNumPrinterPaperStatus.eCoverOpen Then bLockPOS = True

            ' Locking also needs Fine Dine QSR mode, the lock-on-printer-error flag and an
            ' existing lock object that is not already locked. CancelMessage is set only when the
            ' lock returns ResultOK.
            If (bLockPOS) AndAlso (gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eFineDineQSR) AndAlso (gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eQCLockPOSOnPrinterError)) AndAlso Not m_objTerminalLock Is Nothing AndAlso m_objTerminalLock.TerminalLocked = False Then
                If (LockTerminal_Function(m_ObjJournal, Nothing, New PosLinkKeyEventArgs, m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, gblOptions.cThisECR).iRetCode = eNumRetCode.ResultOK) Then e.CancelMessage = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double right-click on the rear form turns on the show-COM-port flag in this terminal's
    ''' saved record, then closes the rear screen.
    ''' </summary>
    Private Sub m_objRearForm_OnDblRightClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objRearForm.OnDblRightClick

        Dim objTermConfig As New cTerminalConfig
        Dim objEcr As cECRRec = Nothing
        If objTermConfig.Find("", False) Then

            ' The record is loaded by ByRef, so objEcr stays Nothing and nothing is saved if
            ' loading fails.
            objTermConfig.LoadEcrRec(gblOptions.szAppPath, objEcr)
            objTermConfig.Close()

            If Not objEcr Is Nothing Then
                objEcr.SetFlag2(cECRRec.eFlags2.eShowComPort, True)
                objTermConfig.SaveEcrRec(objEcr)
            End If

        End If
        objTermConfig.Close()

        CloseRearScreen()
    End Sub

    ''' <summary>
    ''' Adds dValue to the charge entry matching this group, PLU offset, modifier, key text and NO
    ''' state, creating the entry the first time. A "NO" option and the plain option have different
    ''' keys, so they are summed apart.
    ''' </summary>
    Private Sub AddChargeItem(ByVal objGroup As ButtonOptionsList.cButtonOptionsGroup.cGroup, ByRef arrChargePLUS As System.Collections.Hashtable, ByVal objButton As ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem, ByVal dValue As Double, ByVal bIsNo As Boolean)
        Dim szKey As String = objGroup.m_szGUID & ":" & CStr(objButton.m_lOffset) & ":" & CStr(objButton.m_iModifier) & ":" & objButton.KeyText & ":" & CStr(bIsNo)
        Dim objChargeItem As cPluOptionsChargeItems = Nothing
        Dim objPlu As New cPlu

        If arrChargePLUS.ContainsKey(szKey) Then
            objChargeItem = arrChargePLUS(szKey)
        Else
            objChargeItem = New cPluOptionsChargeItems
            ' m_iPos is the table's count at insertion, so entries are numbered in the order they
            ' were first added, starting at 0.
            objChargeItem.m_iPos = arrChargePLUS.Count
            objChargeItem.m_lPluNo = objButton.m_lOffset
            objChargeItem.m_objPluRec = objPlu.FindCache(objButton.m_lOffset)
            objChargeItem.m_bIsNo = bIsNo
            objChargeItem.m_lButtonNo = objButton.m_lButtonNo
            objChargeItem.m_szGroupGUID = objGroup.m_szGUID
            If bIsNo = True Then
                objChargeItem.m_szPrefix = "NO"
                objChargeItem.m_szSuffix = "NO"
            End If
            objChargeItem.m_szText = objButton.KeyText
            objChargeItem.m_iModifier = objButton.m_iModifier
            arrChargePLUS.Add(szKey, objChargeItem)
        End If
        ' Values add up across calls. For example, two calls of 0.50 for the same key leave
        ' m_dValue at 1.00.
        objChargeItem.m_dValue += dValue
    End Sub


    ''' <summary>
    ''' Opens the customer's rear screen on the second monitor, when there is one. A small device
    ''' has no rear screen.
    ''' </summary>
    Private Sub InitRearScreen(ByRef objLabel As Windows.Forms.Label)
        If m_eDeviceMode = enumDeviceMode.eSmallDevice Then Exit Sub

        ' Calls from another thread are re-run on the base form's UI thread through Invoke. Any
        ' exception is passed to DoAssert and this call returns.
        If m_ObjBaseForm IsNot Nothing AndAlso m_ObjBaseForm.InvokeRequired Then
            Try
                m_ObjBaseForm.Invoke(New DelegateInitRearScreen(AddressOf InitRearScreen), New Object() {objLabel})
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If

        ' With only one monitor, any rear screen already open is closed instead.
        If Windows.Forms.Screen.AllScreens.Length < 2 Then
            CloseRearScreen()
            Exit Sub
        End If

        UpdateControlText(objLabel, "Initializing Rear Screen")
        ' An existing rear form is reused; its properties are reapplied each time before it is
        ' shown.
        If m_objRearForm Is Nothing Then m_objRearForm = New CustomControl.frmRearScreen
        InitRearScreenProperties()
        m_objRearForm.Show()
    End Sub

    ''' <summary>
    ''' Fits the rear screen to the second monitor and applies its picture delay and journal fonts.
    ''' </summary>
    Private Sub InitRearScreenProperties()
        If m_objRearForm Is Nothing Then Exit Sub

        Dim arrScreens As Windows.Forms.Screen() = Windows.Forms.Screen.AllScreens
        If arrScreens.Length > 1 Then
            ' Bounds are set to the second monitor (index 1), with a Manual start position so
            ' Windows does not place the form itself.
            m_objRearForm.StartPosition = Windows.Forms.FormStartPosition.Manual
            m_objRearForm.Bounds = arrScreens(1).Bounds
        End If

        Dim objRearDisplaySettings As EposDatabase.cGlobalSettings.cRearDisplaySettings = CType(m_rstGlobalSettings.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eRearDisplaySettings), EposDatabase.cGlobalSettings.cRearDisplaySettings)
        ' If the rear display settings cannot be read, the form keeps its current picture delay.
        If objRearDisplaySettings IsNot Nothing Then m_objRearForm.PictureDelay = objRearDisplaySettings.RearScreenPictureDelay
        If m_ObjJournal IsNot Nothing AndAlso gblOptions.cThisECR IsNot Nothing Then m_objRearForm.InitJournalFonts(m_ObjJournal, gblOptions.cThisECR.RearJournalFontSize)
    End Sub

    ''' <summary>
    ''' Closes the rear screen, if one is open.
    ''' </summary>
    Private Sub CloseRearScreen()
        If m_objRearForm Is Nothing Then Exit Sub

        ' The field is cleared before Close and Dispose run, so it ends up Nothing even if either
        ' call throws, and any code reached during the close sees no rear form.
        Dim objRearForm As CustomControl.frmRearScreen = m_objRearForm
        m_objRearForm = Nothing
        Try
            objRearForm.Close()
            objRearForm.Dispose()
        Catch ex As Exception
            DoAssert(ex)
        End Try
    End Sub
End Class
End Namespace
