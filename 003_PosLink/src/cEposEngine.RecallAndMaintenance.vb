' Runs till function keys and returns a KEYRETURN_STRUCT whose iRetCode, szText, szJournalText and
' bResetFunctionBarPage tell the caller what to show. The recall path runs in two stages.
' RecallTransaction_Function checks that the open transaction can take a recall and lets the clerk
' pick a sale from history. DoRecallProc then loads that sale's file twice: it refunds and closes
' one copy, and copies the other into the open transaction. The remaining handlers show cashless
' and gift card balances, start a software update, minimise the window, set the clock, list
' receipts, or, after a Yes/No popup that defaults to No, reset track locks, delete PLUs, clear
' sales totals or clear tracks, closing or disconnecting their database object on both outcomes.
Option Strict On

Imports PosLink.mainModule
Imports PosLink.cEposEngine.KeyReturnIntoFunctionsProcOK_RetEnum
Imports System.ServiceProcess
Imports EposWebComms
Imports EposDatabase
Imports EposComms
Imports PosLink.cEposEngine.TillWindowtype
Imports EposDatabase.cStockLevels
Imports EposDatabase.FunctionFlags
Imports System.Runtime.InteropServices
Imports System.Text


Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Function Record Handlers"
    ''' <summary>
    ''' Tests the open transaction in a fixed order: no counted items, not wastage, not refund, not
    ''' already recalled. The first failed test returns an error text with bResetFunctionBarPage
    ''' False, and the history picker is shown only when all four pass.
    ''' </summary>
    Private Function RecallTransaction_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, objThisEcr As cECRRec, ByRef objFromKeyboard As CustomControl.KeyboardControl, bFromMacro As Boolean, bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = ""
        RetStruct.szText = ""

        If objTrans IsNot Nothing Then
            ' Any count above zero blocks the recall; one sold line gives 1 and returns "Not
            ' Allowed When Items Have Been Sold".
            If objTrans.SubTotalItemCountWithCorrections(True) > 0 Then
                RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                RetStruct.szText = cUsrTxt.txt("Not Allowed When Items Have Been Sold")
                RetStruct.bResetFunctionBarPage = False
            Else
                If objTrans.WastageFlags.IsWastage Then
                    RetStruct.bResetFunctionBarPage = False
                    RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.txt("Function Not Allowed In Wastage Mode")
                Else
                    If objTrans.RefundFlags.IsRefund Then
                        RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                        RetStruct.szText = cUsrTxt.txt("You Cannot Recall In Refund Mode")
                        RetStruct.bResetFunctionBarPage = False
                    Else
                        If objTrans.RecalledTransaction Then
                            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                            RetStruct.szText = cUsrTxt.txt("You Cannot Recall Into A Recalled Transaction")
                            RetStruct.bResetFunctionBarPage = False
                        Else

                            'select a transaction from transaction history
                            Dim SelectTransactionFOrm = New frmSelectTransaction(cTransHistory.eShowItems.eTransactions, mainModule.gblOptions.szAppPath)
                            ' Stays Nothing unless the picker closes with OK on a selected row,
                            ' and Nothing skips the recall entirely.
                            Dim objSelectedItem As cTransHistory.cTransHistoryRec = Nothing

                            ' The picker is modal over the base form, so the handler waits here
                            ' until the clerk closes it.
                            SelectTransactionFOrm.ShowDialog(m_ObjBaseForm)
                            ' Both OK and a selected row are required; cancelling, or OK with no
                            ' row, returns the struct as first built with empty texts.
                            If SelectTransactionFOrm.DialogResult = DialogResult.OK AndAlso SelectTransactionFOrm.SelectedItem IsNot Nothing Then
                                objSelectedItem = CType(SelectTransactionFOrm.SelectedItem.ItemData, cTransHistory.cTransHistoryRec)
                            End If

                            ' ItemData has already been read into objSelectedItem, so the picker
                            ' can be disposed before the recall runs.
                            SelectTransactionFOrm.Dispose()
                            SelectTransactionFOrm = Nothing


                            If Not objSelectedItem Is Nothing Then
                                'we have found a transaction to change finalising to refund flag
                                'then recall transaction
                                RetStruct = DoRecallProc(objTrans, objSelectedItem, objThisEcr, objCurrentClerk, objJournal, objRearDisplay, objRearForm, objSalesBroadcast, objCCTVDevice, objKeyEventArgs)
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' With no open transaction, nothing is shown and the clerk gets the NoTransaction
            ' text.
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.NoTransaction
            RetStruct.bResetFunctionBarPage = False
        End If

        Return (RetStruct)
    End Function

    ''' <summary>
    ''' Loads the chosen history file twice into separate objects. objRecalledFinalisedTrans is
    ''' refunded, journalled and closed through ProcessMediaFinal. objRecallTr is copied into the
    ''' open transaction, then marked recalled and written back over the same file. Every refusal
    ''' returns ResultError with bResetFunctionBarPage False.
    ''' </summary>
    Private Function DoRecallProc(objTrans As cTransaction, objHistRec As cTransHistory.cTransHistoryRec, objThisEcr As cECRRec, objCurrentClerk As cClerkRec, objJournal As CustomControl.CustomJournal, objRearDisplay As cRearDisplay, objRearForm As CustomControl.FrmRearScreen, objSalesBroadcast As cSalesBroadcast, objCctvDevice As cCCTVDevice, objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = ""
        RetStruct.szText = ""

        ' The path is built by plain concatenation, so szAppPath must end in a separator;
        ' "C:\Pos\" with FileName "T0001" gives "C:\Pos\TodaysTransactions\T0001.Bin".
        Dim sCompFile As String = gblOptions.szAppPath + "TodaysTransactions\" + objHistRec.FileName + ".Bin"

        'deserialise transaction from transaction history
        Dim objRecalledFinalisedTrans As cTransaction = cTransaction.Deserialize(sCompFile, False)

        'deserialise transaction from transaction history to be recalled
        Dim objRecallTr As cTransaction = cTransaction.Deserialize(sCompFile, False)

        ' A failed load of the first copy returns "Failed To Get Transaction" without showing any
        ' form.
        If objRecalledFinalisedTrans IsNot Nothing Then
            If objRecalledFinalisedTrans.RecalledTransaction = False Then
                ' Copies the position kept in the history record onto the loaded copy before the
                ' receipt is built from it.
                objRecalledFinalisedTrans.TransactionPos = objHistRec.m_iTransPos

                ' Only the returned PrintDocument is used, to feed the preview below; if it is
                ' Nothing, no form opens and the struct returns with empty texts.
                Dim objprintResult = cPrinting.PrintReceipt(objRecalledFinalisedTrans, False, False, False, objCurrentClerk, 0, 0, 0, CType(cGlobalOptions.GetOption.m_eReceiptTaxFormat, cPrinting.eNumTaxFormat), 0, True, True, True, objThisEcr, cPrinting.eNumSendType.ePrinter, "", Now, InterNetOK, Nothing, Nothing, Nothing, False)
                If objprintResult.PrintDocument IsNot Nothing Then
                    Dim frmPrintPreview As New frmViewReceipt(objprintResult.PrintDocument, False, False)
                    frmPrintPreview.TopMost = True
                    frmPrintPreview.WantExitButton = True
                    ' Relabelling OK to "Recall" makes confirming the preview the act of
                    ' recalling; any other close gives an error with no text.
                    frmPrintPreview.btnOK.Text = "Recall"
                    frmPrintPreview.BringToFront()
                    frmPrintPreview.ShowDialog(m_ObjBaseForm)
                    If frmPrintPreview.DialogResult = DialogResult.OK Then


                        'update refund flag to true
                        'mark original transaction as refunded
                        objRecalledFinalisedTrans.RefundClosedTrack(objThisEcr, cTransItem.eRefundType.eItemRefund)


                        'print refund tender 
                        objRecalledFinalisedTrans.FillJournal(objJournal, True, objThisEcr)
                        ' Set on the refunded copy only after the refund and journal steps, before
                        ' its totals are checked.
                        objRecalledFinalisedTrans.RecalledTransaction = True

                        'update refunded transaction as recalled 
                        Dim TotalsResult = objRecalledFinalisedTrans.GetTotals(False)

                        ' Only a zero amount left to pay continues; a remaining 2.50 stops here
                        ' and is formatted by FormatCurrency into the #1 argument of the message.
                        If TotalsResult.m_dTotalToPay = Decimal.Zero Then
                            ' Closes the refunded copy with a zero amount on this ECR's receipt
                            ' printer; only m_bComplete of the result is used below.
                            Dim ProcessMediaFinalResult = ProcessMediaFinal(objThisEcr, mainModule.gblOptions.szAppPath, objJournal, objRecalledFinalisedTrans, Nothing, False, -1, Nothing, True, objCurrentClerk, Decimal.Zero, objThisEcr.ReceiptPrinter, Nothing, False, False, objKeyEventArgs, objRearForm, False, False, m_ObjBaseForm, objThisEcr.EcrLocation, cTransItem.eAddSource.Unknown, objRearDisplay, objSalesBroadcast, objCctvDevice, False, False, False, m_objTabNotifications)

                            ' The open transaction is changed only after the refund has closed, so
                            ' a failed close leaves objTrans and the history file as they were.
                            If ProcessMediaFinalResult.m_bComplete Then
                                ' Copies from objRecallTr, the copy that was never refunded, so
                                ' the open transaction gets the sale's original lines.
                                objTrans.CopyFromClosedTrack(objRecallTr, objThisEcr, objCurrentClerk)

                                ' Redraws the journal from the recalled lines and refreshes the
                                ' rear display sign-on message for the clerk.
                                objTrans.FillJournal(objJournal, False, objThisEcr, True)

                                RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)

                                objRecallTr.RecalledTransaction = True
                                objRecallTr.Serialize(sCompFile)

                            Else
                                RetStruct.bResetFunctionBarPage = False
                                RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                                RetStruct.szText = cUsrTxt.txt("Cannot recall transaction still open after refund")
                            End If
                        Else
                            RetStruct.bResetFunctionBarPage = False
                            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                            RetStruct.szText = cUsrTxt.txt("Cannot recall becuase the original transaction is Not final due: #1", FormatCurrency(TotalsResult.m_dTotalToPay))
                        End If
                    Else
                        ' The clerk closed the preview without choosing Recall, so the result is
                        ' an error with no message text.
                        RetStruct.bResetFunctionBarPage = False
                        RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                    ' Disposed on every branch once the preview has been shown.
                    frmPrintPreview.Dispose()
                    frmPrintPreview = Nothing
                End If
            Else
                ' The saved sale already carries the recalled flag.
                RetStruct.bResetFunctionBarPage = False
                RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                RetStruct.szText = cUsrTxt.txt("Cannot Recall A Recalled Transaction")
            End If
        Else
            RetStruct.bResetFunctionBarPage = False
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.txt("Failed To Get Transaction")

        End If

        Return RetStruct

    End Function

    ''' <summary>
    ''' Starts from this ECR's framework, the global beta flag, an empty version string and no
    ''' patch. A pending online request overrides these only when its version string is longer than
    ''' three characters, so a three-character string is ignored, but the request is still cleared.
    ''' </summary>
    Private Function UpdateSoftware_Function(ByRef objJournal As CustomControl.CustomJournal, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As CustomControl.FrmRearScreen,
                                    bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = ""
        RetStruct.szText = ""

        Dim szVersion As String = String.Empty
        Dim objFrameWork As cECRRec.SoftwareFrameWorkTypes = objThisEcr.SoftwareFrameWork


        Dim bBeta As Boolean = mainModule.gblOptions.bBeta
        Dim bIsPatch As Boolean = False

        ' UpdateRequired is the only gate for reading and clearing the online request; without it
        ' the defaults above go through unchanged.
        If OnLineUpdateRequest.UpdateRequired Then
            If OnLineUpdateRequest.UpdateToVersion.Length > 3 Then
                szVersion = OnLineUpdateRequest.UpdateToVersion
                objFrameWork = OnLineUpdateRequest.UpdateUsingFrameWork
                bBeta = OnLineUpdateRequest.BetaVersion
                bIsPatch = OnLineUpdateRequest.Repatch
            End If
            ' Clearing runs whenever an update was requested, even if its values were not used, so
            ' the same request is not picked up again.
            OnLineUpdateRequest.Clear(False)
        End If


        ' Always asks questions, with True in the same call; the struct from SafeUpdateSoftWare is
        ' returned unchanged.
        RetStruct = SafeUpdateSoftWare(objJournal, frmUpdatePos.eNumUpdateMethod.eShowQuestions, True, szVersion, objRearform, bUnattended, bIsPatch, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, bBeta, objFrameWork)


        Return (RetStruct)

    End Function

    ''' <summary>
    ''' Only minimises the base form; with no base form it does nothing, and in both cases it
    ''' returns empty texts.
    ''' </summary>
    Private Function MinimizeApp_Function(objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = ""
        RetStruct.szText = ""

        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.WindowState = FormWindowState.Minimized
        End If

        Return (RetStruct)
    End Function

    ''' <summary>
    ''' Uses the keypad value as the card number. If the keypad value is empty, PayPoint asks for
    ''' the number in a form and any other cashless system gets "Not Supported". The lookup then
    ''' runs only while no error has been set and a number exists.
    ''' </summary>
    Private Function CheckCashLessBalance_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction,
                                                objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, szKeyPadValue As String, bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = ""
        RetStruct.szText = ""

        Dim objCheckFlags As New FunctionFlags.cCheckCashLessBalance(objRec)

        Dim szCardNox As String = cUtilities.StringtoString(szKeyPadValue)
        If szCardNox.Length = 0 Then
            Select Case objCheckFlags.m_eCashLessType
                Case cOptionsRec.eCashLessSystem.ePayPoint
                    ' The entry form accepts any card type, so a typed or swiped number both end
                    ' up in ReturnString.
                    Dim frmGetCardNumber As New frmEntry(cUsrTxt.txt("Enter Card Number"), cMagCardConfig.eNumCardTypes.eAny, 0, False, False, "")
                    frmGetCardNumber.ShowDialog(m_ObjBaseForm)
                    szCardNox = frmGetCardNumber.ReturnString
                    If Not frmGetCardNumber.DialogResult = DialogResult.OK Then
                        szCardNox = ""
                    End If
                    frmGetCardNumber.Dispose()

                Case Else
                    RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.txt("Not Supported")
            End Select
        End If

        ' A number typed on the keypad for a non-PayPoint system skips the first Select and
        ' reaches "Not Supported" at the Case Else here.
        If RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso szCardNox.Length > 0 Then

            Select Case objCheckFlags.m_eCashLessType
                Case cOptionsRec.eCashLessSystem.ePayPoint


                    ' Uses the global ECR rather than a passed one; the return code and text of
                    ' the balance display are handed straight back.
                    Dim CashLessResult = ShowCashLessTotals(mainModule.gblOptions.cThisECR, szCardNox, 0, Nothing, True, bUnattended)

                    RetStruct.iRetCode = CashLessResult.m_iRetCode
                    RetStruct.szText = CashLessResult.m_szText

                Case Else
                    RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.txt("Not Supported")
            End Select
        End If

        Return (RetStruct)
    End Function

    ''' <summary>
    ''' Passes the keypad value to CheckGiftBalanceProc as the card number, even when it is empty,
    ''' along with the gift card system from the function record. The result fills the message, and
    ''' a receipt may follow.
    ''' </summary>
    Private Function CheckGiftCardBalance_Function(ByRef objTrans As EposDatabase.cTransaction,
                                                objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, szKeyPadValue As String, bUnattended As Boolean,
                                                objThisEcr As cECRRec) As KEYRETURN_STRUCT


        Dim RetStruct As New KEYRETURN_STRUCT

        Dim szCardNo As String = EposDatabase.cUtilities.StringtoString(szKeyPadValue)
        Dim CheckFlags As New FunctionFlags.cCheckGiftCardBalance(objRec)

        RetStruct.szJournalText = ""
        RetStruct.szText = ""


        Dim GiftRes = CheckGiftBalanceProc(objThisEcr, szCardNo, bUnattended, CheckFlags.m_eGiftCardType, objCurrentClerk)

        ' Any code other than ResultError counts as success here, so lines are shown and printing
        ' may follow.
        If GiftRes.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
            ' Joins the message lines with CrLf between them and none at the end; "Card 123" and
            ' "Balance 5.00" become two lines.
            Dim bRetSB As New System.Text.StringBuilder("")
            For Each sLine As String In GiftRes.arrMsgLines
                If bRetSB.Length > 0 Then
                    bRetSB.Append(vbCrLf)
                End If
                bRetSB.Append(sLine)
            Next
            RetStruct.szText = bRetSB.ToString

            RetStruct.iRetCode = GiftRes.iRetCode
            RetStruct.szMsgBoxTitleText = GiftRes.szMsgBoxTitleText
            ' Set so the balance text is shown even though the result is OK.
            RetStruct.bShowTextIfOKResult = True

            ' Prints only when asked and a receipt printer number above zero is set; zero skips
            ' printing with no message.
            If GiftRes.bAskToPrint AndAlso objThisEcr.ReceiptPrinter > 0 Then
                Select Case GiftRes.eGiftType
                    ' Givex prints its prepared document lines, while every other system prints
                    ' from card number, balance and valid-to date.
                    Case FunctionFlags.cCheckGiftCardBalance.eGiftCardSystem.eGivex
                        cPrinting.PrintGivex(Nothing, GiftRes.arrPrintDocLines, objThisEcr.ReceiptPrinter, objCurrentClerk, objThisEcr)

                    Case Else
                        cPrinting.PrintGiftCardBalance(GiftRes.szCardNo, Nothing, GiftRes.dBalance, GiftRes.dtValidTo, objThisEcr.ReceiptPrinter, GiftRes.iPrintType, objCurrentClerk, GiftRes.eGiftType, objThisEcr)
                End Select
            End If
        Else
            ' On error the text comes from szError, not from the message lines.
            RetStruct.szText = GiftRes.szError
            RetStruct.iRetCode = GiftRes.iRetCode
            RetStruct.szMsgBoxTitleText = GiftRes.szMsgBoxTitleText

        End If

        Return (RetStruct)
    End Function

#End Region



    ''' <summary>
    ''' Lets the clerk set the terminal's date and time, or take them from the tracking master.
    ''' </summary>
    Private Function SetDateAndTime_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        ' The form is built from the current session; the struct returns empty whatever the clerk
        ' does in it.
        Dim frm As New frmDateTime(GetCurrentSession)
        frm.ShowDialog(m_ObjBaseForm)
        frm.Dispose()
        Return RetStruct
    End Function

    ''' <summary>
    ''' Shows the receipts of every clerk for the business date.
    ''' </summary>
    Private Function ReceiptHistory_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        ' The same -1 is passed to both the constructor and LoadData, with this ECR's business
        ' date.
        Dim objViewReceipt As New frmViewReceipts(-1, gblOptions.cThisECR.BusinessDate)
        ' The viewer closes itself after the configured dialog timeout.
        objViewReceipt.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        ' When LoadData returns False the viewer is never shown; it is disposed on both paths.
        If objViewReceipt.LoadData(-1) Then
            objViewReceipt.ShowDialog(m_ObjBaseForm)
        Else
            RetStruct.bResetFunctionBarPage = False
            RetStruct.szText = cUsrTxt.Txt("No Receipts To View")
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objViewReceipt.Dispose()
        Return RetStruct
    End Function

    ''' <summary>
    ''' After the clerk confirms, frees every track lock on the tracking master.
    ''' </summary>
    Private Function ResetTrackLocks_Function(ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                              ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        ' Unattended runs skip the popup and go straight to the reset.
        If bUnattended = False Then
            ' The popup defaults to No, and any answer other than Yes returns with no error code
            ' and bResetFunctionBarPage False.
            If SafeShowMsgBox(cUsrTxt.Txt("Reset Track Locks"), cUsrTxt.Txt("Reset All Track Locks") & " ?", 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                RetStruct.bResetFunctionBarPage = False
                Return RetStruct
            End If
        End If

        Dim objTracking As New cTracking
        ' Success adds a journal line only; failure sets an error, and Disconnect runs on both
        ' paths.
        If objTracking.ResetAllTrackLocks(False, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath) Then
            RetStruct.szJournalText = cUsrTxt.Txt("Track Locks Reset")
        Else
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.Txt("Failed To Reset Track Locks")
        End If
        objTracking.Disconnect()
        Return RetStruct
    End Function

    ''' <summary>
    ''' After the clerk confirms, deletes every PLU; the keyboards are rebuilt when next shown.
    ''' </summary>
    Private Function DeleteAllPlus(ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        ' Unlike the track handlers, this one has no unattended flag and always asks.
        If SafeShowMsgBox(cUsrTxt.Txt("Delete All PLUs"), cUsrTxt.Txt("Delete All PLUs") & " ?", 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
            RetStruct.bResetFunctionBarPage = False
            Return RetStruct
        End If

        Dim objPlu As New cPlu
        If objPlu.DeleteALL() Then
            ' Re-caches after the delete and sets ReInitKeybaord, so keys no longer offer the
            ' removed PLUs.
            objPlu.Cache()
            ReInitKeybaord = True
            RetStruct.szJournalText = cUsrTxt.Txt("All PLUs Deleted")
        Else
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.Txt("Failed To Delete PLUs")
        End If
        ' Closed whether or not the delete succeeded.
        objPlu.Close()
        Return RetStruct
    End Function

    ''' <summary>
    ''' After the clerk confirms, clears the sales totals the reports are built from.
    ''' </summary>
    Friend Function ClearAllSalesData_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        ' Always confirmed, whatever the caller; the popup defaults to No.
        If SafeShowMsgBox(cUsrTxt.Txt("Clear All Sales Data"), cUsrTxt.Txt("Clear All Sales Data") & " ?", 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
            RetStruct.bResetFunctionBarPage = False
            Return RetStruct
        End If

        Dim objTotals As New cReportTotals
        ' Success writes a journal line, while failure shows an error text; the totals object is
        ' closed either way.
        If objTotals.DeleteALL() Then
            RetStruct.szJournalText = cUsrTxt.Txt("All Sales Data Cleared")
        Else
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.Txt("Failed To Clear Sales Data")
        End If
        objTotals.Close()
        Return RetStruct
    End Function

    ''' <summary>
    ''' After the clerk confirms, clears every open track (tables, tabs and clerk bills) on the
    ''' tracking master.
    ''' </summary>
    Friend Function ClearAllTracks(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean,
                                    ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                    ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szJournalText = String.Empty
        RetStruct.szText = String.Empty

        If bUnattended = False Then
            ' Unattended runs skip this popup, as in ResetTrackLocks_Function.
            If SafeShowMsgBox(cUsrTxt.Txt("Clear All Tracks"), cUsrTxt.Txt("Clear All Tables, Tabs And Clerk Bills") & " ?", 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                RetStruct.bResetFunctionBarPage = False
                Return RetStruct
            End If
        End If

        Dim objTracking As New cTracking
        ' Only failure is reported; success returns empty texts and adds no journal line.
        If objTracking.ClearAllTracks(False, objCurrentClerk, objThisEcr, bUnattended, gblOptions.szAppPath) = False Then
            RetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            RetStruct.szText = cUsrTxt.Txt("Failed To Clear Tracks")
        End If
        objTracking.Disconnect()
        Return RetStruct
    End Function
End Class
