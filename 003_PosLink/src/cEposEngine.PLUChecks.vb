' Runs the checks that decide whether a PLU may be added to the current transaction, clears PLU
' shift state afterwards, prices a PLU and links ad hoc condiments to a main item. DoPLUChecks
' writes its result into the caller's KEYRETURN_STRUCT, and each check runs only while iRetCode is
' still Ok, so the first failure's message is the one that is kept. GetPluValue passes its pricing
' work to cPriceEngine, telling it whether a condiment shift is active on the transaction.
' InitAdHocPlu uses the journal to find the main item a condiment belongs to and can copy that
' item's quantity back to the caller through ByRef parameters.
Option Explicit On

Imports EposDatabase
Imports PosLink.cTransItem
Imports PosLink.cGetTotalsResult
Imports CustomControl
Imports EposDatabase.cParkedTrans
Imports PosLink.EngineEnums
Imports EposDatabase.cPluRec
Imports EposDatabase.cFinalisationType
Imports PosLink.cTransaction
Imports EposDatabase.cTransItem
Imports EposDatabase.cRange
Imports EposDatabase.cTransItem.eInstructionType
Imports EposDatabase.cKeyRET
Imports EposDatabase.cCount
Imports EposDatabase.cTable
Imports EposComms


Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' If objTrans is Nothing, no totals are read and the modifier check also needs a transaction,
    ''' so nothing is rejected. The caller must pass objRetValue with iRetCode set to Ok, or every
    ''' check is skipped.
    ''' </summary>
    Private Sub DoPLUChecks(ByVal objPluRec As EposDatabase.cPluRec, ByRef objTrans As EposDatabase.cTransaction, ByRef objRetValue As KEYRETURN_STRUCT, ByVal iModifierNo As Integer, ByRef objJournal As CustomControl.CustomJournal)
        Dim objTransTotals As EposDatabase.cGetTotalsResult = Nothing

        If Not objTrans Is Nothing Then
            objTransTotals = objTrans.GetTotals(False)
        End If


        If Not objTransTotals Is Nothing Then
            ' This check does not exit the method; the later blocks are skipped only because
            ' iRetCode is no longer Ok.
            If objTransTotals.m_bHasPaidOut Then
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = EposDatabase.cUsrTxt.Txt("Not Allowed During Paid Out")
            End If


            '######################################################################################
            '######################################################################################
            '######################################################################################

            'Moved new checks here - 18/2/08
            'Deposit Paid Checks
            If objRetValue.iRetCode = eNumRetCode.Ok Then
                ' A deposit-taken PLU is refused once the sub-total counts any item, so it can
                ' only open a transaction. Any other PLU is refused while the transaction holds a
                ' deposit received.
                If objPluRec.m_eCreditPluType = EposDatabase.cTransItem.eCreditType.CR_DEPOSIT_TAKEN Then
                    If Not objTrans Is Nothing Then
                        If objTrans.SubTotalItemCount(True, True) <> 0 Then
                            ' On this error and the matching ledger error, the function bar page
                            ' is told not to reset; the other errors leave that field as the
                            ' caller set it.
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                            objRetValue.szText = EposDatabase.cUsrTxt.Txt("Deposit Taken Not Allowed When Items Have Been Sold")
                        End If
                    End If
                Else
                    If objTransTotals.m_bHasDepositRecieved = True Then
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = EposDatabase.cUsrTxt.Txt("Not Allowed During Deposit Received") 'No deposit taken items during deposit received transactions.
                    End If
                End If
            End If

            'Moved ledger settlement checks here - 26/7/2010
            'Ledger Settlement Checks
            If objRetValue.iRetCode = eNumRetCode.Ok Then
                ' This follows the deposit pattern for the BACS credit type: the ledger PLU must
                ' come before any item, and no other PLU may follow a ledger settlement.
                If objPluRec.m_eCreditPluType = EposDatabase.cTransItem.eCreditType.CR_BACS Then
                    If Not objTrans Is Nothing Then
                        If objTrans.SubTotalItemCount(True, True) <> 0 Then
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                            objRetValue.szText = EposDatabase.cUsrTxt.Txt("Ledger Settlement Not Allowed When Items Have Been Sold")
                        End If
                    End If
                Else
                    If objTransTotals.m_bHasLedgerSettlement = True Then
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = EposDatabase.cUsrTxt.Txt("Not Allowed During Ledger Settlement")
                    End If
                End If
            End If
            'Ledger Settlement Checks - Mutually exclusive
            If objRetValue.iRetCode = eNumRetCode.Ok Then
                ' This is a second guard based on PLU count. A BACS PLU is refused when the totals
                ' already count PLUs but no ledger settlement is present, so ledger payments
                ' cannot be mixed with ordinary items.
                If objPluRec.m_eCreditPluType = EposDatabase.cTransItem.eCreditType.CR_BACS Then
                    If objTransTotals.m_lPluCount <> 0L Then
                        If Not objTransTotals.m_bHasLedgerSettlement Then
                            '20/05/2010 - CR0043/0044 - Settlement Amount Calculation Rules - do not allow mixed PLUs and Ledger when paying off a ledger account
                            objRetValue.iRetCode = eNumRetCode.ResultError
                            objRetValue.szText = EposDatabase.cUsrTxt.Txt("Not Allowed With Other Items")
                        End If
                    End If
                Else
                    If objTransTotals.m_bHasLedgerSettlement Then
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = EposDatabase.cUsrTxt.Txt("Not Allowed During Ledger Settlement")
                    End If
                End If
            End If
            '######################################################################################
            '######################################################################################
            '######################################################################################

        End If

        If objRetValue.iRetCode = eNumRetCode.Ok Then
            ' Here iModifierNo above 1 counts as a modifier being applied, while 0 or 1 passes. On
            ' failure, the message is prefixed with the PLU description and number, and
            ' ResetModifier clears the pending modifier through the journal so the next entry
            ' starts unmodified.
            If objPluRec.m_bNoModifiersAllowed Then
                If (Not objTrans Is Nothing) Then
                    If (iModifierNo > 1) Then
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = objPluRec.DescriptionWithNumber & vbCrLf & EposDatabase.cUsrTxt.Txt("Modifiers Not Allowed")
                        objTrans.ResetModifier(objJournal)
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' This does nothing unless a PLU shift is active. With bCheckStayDown True, a shift marked to
    ''' stay after an item is kept, and otherwise it is cleared. With False, the shift and its stay
    ''' flag are always cleared. Each clearing path flags the keyboards for re-initialisation and
    ''' refreshes them to match the new shift state.
    ''' </summary>
    Private Sub ResetPLUShift(ByRef objTrans As EposDatabase.cTransaction, ByVal bCheckStayDown As Boolean)
        If objTrans Is Nothing Then Exit Sub

        If objTrans.PluShift > 0 Then
            If bCheckStayDown = True Then
                If objTrans.PluShiftStaysAfterItem = False Then
                    objTrans.PluShift = 0
                    objTrans.PluShiftFunctionNo = 0
                    ReInitKeybaord = True
                    RefreshKeyboards(Nothing, objTrans)
                End If
            Else
                objTrans.PluShift = 0
                objTrans.PluShiftStaysAfterItem = False
                objTrans.PluShiftFunctionNo = 0
                ReInitKeybaord = True
                RefreshKeyboards(Nothing, objTrans)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the value of the plu
    ''' </summary>
    ''' <param name="objTrans"></param>
    ''' <param name="iPriceLevel">The price level to use if price lookup is required</param>
    ''' <param name="objPLURec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPluValue(ByRef objTrans As EposDatabase.cTransaction, ByVal iPriceLevel As Integer, ByVal objPLURec As EposDatabase.cPluRec, ByVal iModifierNo As Integer) As cGetPluValueResult
        Dim objRetValue As cGetPluValueResult
        Dim objPluAlt As EposDatabase.cPluPrices = New EposDatabase.cPluPrices
        Dim objModifier As EposDatabase.cPluPricesRec = Nothing

        Dim bCondimentShifted As Boolean = False

        ' Modifier numbers below 1 are raised to 1, so 0 or -3 are priced as modifier 1, the same
        ' as an unmodified entry.
        If iModifierNo < 1 Then iModifierNo = 1

        ' When there is no PLU record, the result is a new cGetPluValueResult in which only the
        ' requested price level is set.
        If objPLURec Is Nothing Then
            objRetValue = New cGetPluValueResult
            objRetValue.m_iPriceLevelUsed = iPriceLevel
            Return objRetValue
        End If

        'See if we have an active condiment
        If Not objTrans Is Nothing Then
            If Not objTrans.ActiveCondiment Is Nothing Then
                If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
                    bCondimentShifted = True
                End If
            End If
        End If

        ' The price level, modifier number, condiment flag and drinks exchange are all handed to
        ' the price engine; this method adds no pricing logic of its own.
        objRetValue = cPriceEngine.GetPluValueProc(objModifier, bCondimentShifted, objPLURec, iPriceLevel, iModifierNo, m_objDrinksExchange)

        Return objRetValue
    End Function
    Private Sub InitAdHocPlu(ByRef objTrans As EposDatabase.cTransaction, ByVal objJournal As CustomControl.CustomJournal, ByVal objPluRec As EposDatabase.cPluRec, ByRef objCondimentMainPlu As EposDatabase.cTransItem, ByRef bAdHocCondiment As Boolean, ByRef dQty As Double)
        ' Only PLUs marked to be treated as condiments are handled; any other PLU leaves every
        ' ByRef argument unchanged.
        If objPluRec.TreatAsCondiment = False Then Exit Sub

        ' A main item supplied by the caller is kept as it is, and bAdHocCondiment stays as
        ' passed. Otherwise the journal's main PLU is tried first, then the last PLU entry, and
        ' the flag is set only when one of these is found.
        If objCondimentMainPlu Is Nothing Then
            Dim objMainPlu As CustomControl.CustomJournal.CJournalItem = objJournal.FindMainPlu
            If Not objMainPlu Is Nothing Then
                ' The journal entry's VisibleKey is used as the key into the transaction's items,
                ' so objTrans must be set whenever the journal returns an entry.
                objCondimentMainPlu = objTrans.Item(objMainPlu.VisibleKey)
                bAdHocCondiment = True
            Else
                'This code sets the condiment to the last plu being used on the journal.
                objMainPlu = objJournal.selectLastPlu
                If Not objMainPlu Is Nothing Then
                    objCondimentMainPlu = objTrans.Item(objMainPlu.VisibleKey)
                    bAdHocCondiment = True
                End If
            End If

            'Ok, we've got a main plu, now reset the quantity
            If objPluRec.CondimentUseMainPLUQty Then
                If Not objCondimentMainPlu Is Nothing Then
                    'reset the quantity 
                    If bAdHocCondiment = True Then
                        If objCondimentMainPlu.Refunded Then
                            dQty = objCondimentMainPlu.Quantity * (-1)
                        Else
                            dQty = objCondimentMainPlu.Quantity
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
