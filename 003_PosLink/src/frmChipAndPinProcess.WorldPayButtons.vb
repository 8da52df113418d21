' Shows prompts from a WorldPay status reply on the chip and pin form and returns what the
' operator enters. SafeShowWorldPayButtons first moves itself onto the UI thread, then branches on
' the reply's response type. It either adds the reply's buttons to the form or opens a modal entry
' dialog. Entered text goes through the reply's HandlePromptResponse, and any non-empty result
' goes out through m_objWorldPayStatus.SendTCPData. TransactionSent reads the sent flag of the
' current m_objOciusTransaction.
Imports EposDatabase
Imports System.Threading
Imports EposComms.Messaging

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PosLink.cWorldPayStatusRec

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Fields"

    '---------------- Base Vars -------------------
    '----------------------------------------------

#End Region

#Region "World Pay Web Server"

    ''' <summary>
    ''' A Nothing reply is ignored completely, so nothing is drawn and nothing is sent back.
    ''' </summary>
    Private Sub SafeShowWorldPayButtons(ByVal objReply As cWorldPayStatusRec)
        'run the selection type of this page
        If (Not objReply Is Nothing) Then
            '*******************************
            ' Need to invoke panel updates *
            '*******************************
            If (Me.InvokeRequired) Then
                ' When called from a worker thread, the method re-invokes itself through the
                ' delegate, so every control and dialog below is touched only on the form's own
                ' thread.
                Dim d As New DelegateShowWorldPayButtons(AddressOf SafeShowWorldPayButtons)
                Try
                    ' Invoke blocks the calling thread until the UI-thread call returns, including
                    ' any modal dialogs it opens.
                    Me.Invoke(d, New Object() {objReply})
                Catch ex As Exception
                    ' Any exception from the marshalled call is logged at crash severity and not
                    ' rethrown, so the caller carries on as if the reply had been shown.
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Crash SafeShowWorldPayButtons Ex: " + ex.Message, cLog.SeverityLevel.Crash)
                End Try
            Else
                ' szData stays empty whenever the operator cancels, declines or times out, and
                ' that empty string is what goes to HandlePromptResponse.
                Dim szData As String = String.Empty
                Select Case objReply.ResponseType
                    ' The title and prompt pass through cUsrTxt.Txt before display, and each reply
                    ' button becomes a standard-action button carrying its own return data.
                    Case cWorldPayStatusRec.eResponseType.eButtons
                        Me.SafeUpdateLabel(cUsrTxt.Txt(objReply.ResponseTitle), cUsrTxt.Txt(objReply.ResponsePrompt))
                        If (objReply.RespButtons.Count > 0) Then
                            For Each objButtonRec As cWorldPayStatusRec.cRespButton In objReply.RespButtons
                                AddButton(objButtonRec.m_iButtonNo, objButtonRec.m_szButtonText, eEnumButtonAction.eStandard, objButtonRec.m_szRetData)
                            Next
                            ' The keypad is made visible only when at least one button was added,
                            ' and no reply is sent from this branch.
                            Me.SafeSetKeyPadVisible(True)
                        End If

                    Case cWorldPayStatusRec.eResponseType.eDouble
                        ' Response code 405 takes the cashback route; any other numeric request
                        ' gets a general two-decimal amount entry.
                        If (objReply.RespCode = 405) Then
                            Dim bPromptForCashBack As Boolean = False
                            ' With the device's PromptForCashBack off, cashback is skipped without
                            ' asking, after a half-second pause on the UI thread.
                            If (m_objDevice.PromptForCashBack) Then
                                Dim frmPrompt As New frmMsgBox("Cashback", "CashBack Required ?")
                                frmPrompt.initYesNo()
                                ' If the Yes/No box is left alone for 40 seconds it closes as
                                ' button 2, which counts as no cashback.
                                frmPrompt.SetAutoCloseTimeOut(40, eButtonSelected.eButton2)
                                frmPrompt.ShowDialog()
                                If (frmPrompt.ButtonSelected = eButtonSelected.eButton1) Then
                                    bPromptForCashBack = True
                                End If
                                frmPrompt.Dispose()
                            Else
                                Thread.Sleep(500)
                                bPromptForCashBack = False
                            End If

                            If (bPromptForCashBack) Then
                                Dim bCancel As Boolean
                                ' bCancel is read afterwards as the cancel flag from
                                ' GetCashBackAmount.
                                Dim dCash As Double = GetCashBackAmount(bCancel, 0, 0)
                                If (bCancel = False) Then
                                    Dim eResult As eButtonSelected = eButtonSelected.eButton1
                                    ' A zero or negative amount sends an empty string, the same as
                                    ' cancelling.
                                    If (dCash > 0) Then
                                        ' With ConfirmCashBack off, eResult keeps the button 1
                                        ' value, so any positive amount is accepted as entered.
                                        If (m_objDevice.ConfirmCashBack) Then
                                            Dim frmConfirm As New frmMsgBox("Confirm CashBack", cUsrTxt.Txt("Confirm #1 CashBack ?", FormatVal(dCash)))
                                            frmConfirm.AutoCloseTimeOut = 40
                                            frmConfirm.initOKCancel()
                                            frmConfirm.ShowDialog()
                                            eResult = frmConfirm.ButtonSelected
                                            frmConfirm.Dispose()
                                        Else
                                            eResult = eButtonSelected.eButton1
                                        End If

                                        ' CStr formats with the current culture, so 20.5 becomes
                                        ' "20.5" where the decimal separator is a full stop.
                                        If (eResult = eButtonSelected.eButton1) Then
                                            szData = CStr(dCash)
                                        Else
                                            szData = String.Empty
                                        End If
                                    Else
                                        szData = String.Empty
                                    End If
                                Else
                                    szData = String.Empty
                                End If
                            Else
                                szData = String.Empty
                            End If

                        Else
                            ' Input is capped at 9 characters with 2 decimal places and closes
                            ' itself after the global dialog timeout.
                            Dim frmEntry As New frmEntry(objReply.ResponseTitle, cMagCardConfig.eNumCardTypes.eAFullNumberOfCards, 10, False, False, String.Empty)
                            frmEntry.TopMost = True
                            frmEntry.DecimalPlaces = 2
                            frmEntry.MaxEntryLength = 9
                            frmEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            frmEntry.BringToFront()
                            frmEntry.ShowDialog()
                            ' Only an OK result passes the entered text on; Cancel or a timeout
                            ' leaves szData empty.
                            If (frmEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                                szData = frmEntry.ReturnString
                            Else
                                szData = String.Empty
                            End If

                            frmEntry.Dispose()
                            frmEntry = Nothing
                        End If

                        ' With no status connection the entry is thrown away; an empty reply from
                        ' HandlePromptResponse is also not sent.
                        If (Not m_objWorldPayStatus Is Nothing) Then
                            Dim szReply As String = objReply.HandlePromptResponse(szData)
                            If (szReply.Length > 0) Then
                                m_objWorldPayStatus.SendTCPData(szReply, False, m_eLogID)
                            End If
                        End If

                    Case cWorldPayStatusRec.eResponseType.eString
                        ' This is an alphanumeric entry, also limited to 9 characters, and its
                        ' result is handled exactly like the numeric one.
                        Dim frmAlphaNumEntry As New frmAlphaEntry(objReply.ResponseTitle, cMagCardConfig.eNumCardTypes.eAFullNumberOfCards, 9, False, False, True, False)
                        frmAlphaNumEntry.TopMost = True
                        frmAlphaNumEntry.MaxEntryLength = 9
                        frmAlphaNumEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        frmAlphaNumEntry.BringToFront()
                        frmAlphaNumEntry.ShowDialog()
                        If (frmAlphaNumEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                            szData = frmAlphaNumEntry.ReturnString
                        Else
                            szData = String.Empty
                        End If

                        frmAlphaNumEntry.Dispose()
                        frmAlphaNumEntry = Nothing
                        If (Not m_objWorldPayStatus Is Nothing) Then
                            Dim szReply As String = objReply.HandlePromptResponse(szData)
                            If (szReply.Length > 0) Then
                                m_objWorldPayStatus.SendTCPData(szReply, False, m_eLogID)
                            End If
                        End If

                    Case cWorldPayStatusRec.eResponseType.eAddressPostCode
                        'this case is added to handle Administrative Message Prompt Occurs when Transaction fails due to CVV 
                        'or Street Address Verification Mismatch
                        Dim bCancel As Boolean = False
                        ' Two dialogs run one after the other: house number (up to 5 characters),
                        ' then postcode (up to 9).
                        Dim szHouseNo As String = String.Empty
                        Dim szPostCode As String = String.Empty
                        Dim frmHouseNo As New frmOciusEntry("Enter House No.", False)
                        frmHouseNo.TopMost = True
                        frmHouseNo.MaxEntryLength = 5
                        frmHouseNo.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        frmHouseNo.BringToFront()
                        frmHouseNo.ShowDialog()
                        If (frmHouseNo.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                            szHouseNo = frmHouseNo.ReturnString
                        Else
                            szHouseNo = String.Empty
                            ' Cancelling the house number skips the postcode dialog, so one cancel
                            ' ends the whole prompt.
                            bCancel = True
                        End If
                        frmHouseNo.Dispose()
                        frmHouseNo = Nothing
                        If Not bCancel Then
                            Dim frmPostNo As New frmAlphaEntry("Enter PostCode", cMagCardConfig.eNumCardTypes.eAFullNumberOfCards, 9, False, False, True, False)
                            frmPostNo.TopMost = True
                            frmPostNo.MaxEntryLength = 9
                            frmPostNo.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            frmPostNo.BringToFront()
                            frmPostNo.ShowDialog()
                            If (frmPostNo.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                                szPostCode = frmPostNo.ReturnString
                            Else
                                szPostCode = String.Empty
                                bCancel = True
                            End If
                            frmPostNo.Dispose()
                            frmPostNo = Nothing
                        End If

                        If Not bCancel Then
                            ' Both parts are joined with a comma, so house "12" and postcode "XY9"
                            ' give "12,XY9"; a cancel at either step sends an empty string
                            ' instead.
                            szData = szHouseNo & "," & szPostCode
                        Else
                            szData = String.Empty
                        End If

                        If (Not m_objWorldPayStatus Is Nothing) Then
                            Dim szReply As String = objReply.HandlePromptResponse(szData)
                            If (szReply.Length > 0) Then
                                m_objWorldPayStatus.SendTCPData(szReply, False, m_eLogID)
                            End If
                        End If

                End Select
            End If
        End If
    End Sub

#End Region

#Region "World Pay XML Web Server"

    ''' <summary>
    ''' Has the current transaction been sent
    ''' </summary>
    ''' <returns>True if the current transaction has been sent</returns>
    ''' <remarks></remarks>
    Private Function TransactionSent() As Boolean
        ' The result defaults to False, so a missing transaction object counts as not sent.
        Dim bRetVal As Boolean = False

        ' The Nothing check comes first so that reading TransactionSent never hits a null
        ' reference.
        If (Not m_objOciusTransaction Is Nothing) Then
            If (m_objOciusTransaction.TransactionSent) Then
                bRetVal = True
            End If
        End If

        Return bRetVal
    End Function


#End Region

End Class
