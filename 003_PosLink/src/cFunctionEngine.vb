' Handlers for point-of-sale function keys. Each takes the journal, transaction, function record
' and till record, and returns a KEYRETURN_STRUCT whose iRetCode and szText carry the outcome. The
' work is done by showing a dialog owned by the base form, by reading cached or database records,
' or by raising the LoadKeyboard and LogonLogoff events for the owner to act on. The engine given
' to the constructor is used to reset stock countdowns, and the application path is passed on for
' voucher printing.
Imports EposDatabase
Imports CustomControl


Public Class cFunctionEngine
  ' These Objects are passed all the time as they are always needed
  Private m_objBaseForm As PosLink.frmBase
  ''' <summary>
  ''' Only used when building the voucher printer.
  ''' </summary>
  Private m_szAppPath As String

  ''' <summary>
  ''' Used by the stock countdown reset to reset each chosen item and then enable it again.
  ''' </summary>
  Private m_objEngine As PosLink.cEposEngine

  ''' <summary>
  ''' Stores the three shared references without checking them, so the handlers rely on the caller
  ''' passing usable objects.
  ''' </summary>
  Public Sub New(ByVal objBaseForm As PosLink.frmBase, ByVal szAppPath As String, ByVal objEngine As cEposEngine)
    m_objBaseForm = objBaseForm
    m_szAppPath = szAppPath

    m_objEngine = objEngine
  End Sub

  ''' <summary>
  ''' Picks the keyboard to show for the transaction's seating area and raises LoadKeyboard for the
  ''' owner to load it. If the transaction has no area it uses the till's default area. A flag
  ''' position below 1 means the area's own main keyboard; otherwise the keyboard is looked up by
  ''' area and position. For example, a transaction with area 0, a till default of 3 and position 2
  ''' looks up area 3, position 2.
  ''' </summary>
  Public Function SeatingAreaDefaultKeyboard_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objFromKeyboard As KeyboardControl, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
    ' Assigning Nothing gives a structure with every field at its default, so only the fields set
    ' below differ.
    Dim objReturn As KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szMsgBoxTitleText = "Default Seating Area Keyboard"
    objReturn.szText = String.Empty ' the user comments or error text to display
    If objTrans IsNot Nothing Then
      Dim objFlags As New FunctionFlags.cSeatingAreaDefaultKeyboard(objRec)

      Dim lSeatingArea As Integer = objTrans.SeatingArea
      ' Zero and negative values both count as no seating area.
      If lSeatingArea < 1 Then
        ' Has No Seating Area, See If We Have A Default
        lSeatingArea = objThisEcr.DefaultSeatArea
      End If
      If lSeatingArea > 0 Then
        Dim objSeatArea As cSeatingAreasRec = (New cSeatingAreas).FindCache(lSeatingArea)
        If objSeatArea IsNot Nothing Then
          ' Load The Keyboard
          Dim objSelectionRec As cSeatingAreaDefaultKeyboards.cSeatingAreaDefaultKeyboardsRec
          If objFlags.m_iDefaultKeyboardPos < 1 Then
            If objSeatArea.MainKeyboardNo > 0 Then
              objSelectionRec = New cSeatingAreaDefaultKeyboards.cSeatingAreaDefaultKeyboardsRec
              objSelectionRec.m_lKeyboardNo = objSeatArea.MainKeyboardNo
            Else
              ' With no position and no main keyboard this returns with no error and no text, so
              ' the key does nothing.
              Return objReturn
            End If
          Else
            ' FindCache can return Nothing, which is reported below as no keyboard set for that
            ' position.
            objSelectionRec = (New cSeatingAreaDefaultKeyboards).FindCache(lSeatingArea, objFlags.m_iDefaultKeyboardPos)
          End If
          ' No step above sets iRetCode, so this test sees the value the structure was created
          ' with.
          If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOk Then

            If objSelectionRec IsNot Nothing Then
              If objSelectionRec.m_lKeyboardNo > 0 Then
                ' The keyboard must exist in the cache before the event is raised, so the handler
                ' is never asked to load a missing keyboard.
                If (New cKeyboardHead).FindCache(cKeyboardHeadRec.eKeyBoardType.eNormal, objSelectionRec.m_lKeyboardNo) IsNot Nothing Then
                  ' If no handler is attached, raising the event does nothing and the result still
                  ' reports success.
                  RaiseEvent LoadKeyboard(cKeyboardHeadRec.eKeyBoardType.eNormal, objSelectionRec.m_lKeyboardNo, objTrans)
                Else
                  objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                  objReturn.szText = "Keyboard Not Found " & objSelectionRec.m_lKeyboardNo
                End If
              Else
                ' Covers a record that exists but holds keyboard 0; the branch below covers a
                ' record that is missing, and both give the same message.
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = "No Seating Area Keyboard Set For Default " & objFlags.m_iDefaultKeyboardPos
              End If
            Else
              objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
              objReturn.szText = "No Seating Area Keyboard Set For Default " & objFlags.m_iDefaultKeyboardPos
            End If
          End If
        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = "Seating Area Not Found"
        End If
      Else
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = "No Seating Area On Transaction"
      End If

    Else
      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
      objReturn.szText = EposDatabase.cUsrTxt.NoTransaction
    End If

    Return objReturn
  End Function

  ''' <summary>
  ''' Lets the user pick stock countdown groups and resets each one through the engine. Cancelling
  ''' or choosing nothing leaves everything unchanged, and the result is always returned with empty
  ''' text and no error code set.
  ''' </summary>
  Public Function ResetStockCountDown_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objFromKeyboard As KeyboardControl, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
    Dim objReturn As KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty ' the user comments or error text to display

    ' The form takes the till's price level and a global flag for showing descriptions, and closes
    ' by itself after the global dialog timeout.
    Dim frm As New frmPLUCountDownSelect(objThisEcr.DefaultPriceLevel, EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPLUStockCountDownSelectFromDescriptions)) With {
      .AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
    }
    frm.ShowDialog(m_objBaseForm)
    If frm.DialogResult = DialogResult.OK AndAlso frm.CountDownGroupItems IsNot Nothing AndAlso frm.CountDownGroupItems.Count > 0 Then
      For Each item As RoundedListview.RoundedListViewItem In frm.CountDownGroupItems
        ' Each list item carries the item number in ItemData and its stock record in ItemData2.
        Dim objPluStock As EposDatabase.cPluStockRec = item.ItemData2
        ' The countdown is reset first, and the item is then enabled again using the type and
        ' countdown quantity from the same stock record.
        m_objEngine.ResetCountdownForType(item.ItemData, objPluStock.m_eType, bUnattended, objThisEcr)
        m_objEngine.EnableDisableItemProc(objPluStock.m_eType, item.ItemData, EngineEnums.EnumPluSelectMode.EnableItem, True, "ResetStockCountDown_Function",, objPluStock.PluCountDownQty)
      Next
    End If
    ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
    frm.Dispose()

    Return objReturn
  End Function

  ''' <summary>
  ''' Prints the voucher named in the function flags. The voucher head is read from the database and
  ''' then valued against the transaction's basket total for the voucher's basket group. A voucher
  ''' number of 0 or less, a failed query or a missing voucher each return an error.
  ''' </summary>
  Public Function PrintVoucher_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
    Dim objReturn As KEYRETURN_STRUCT = Nothing
    objReturn.szText = String.Empty
    objReturn.szJournalText = String.Empty
    Dim objFlags As New FunctionFlags.cPrintVoucher(objRec)
    If objFlags.m_lVoucherNo > 0 Then
      Dim objVoucherHead As New EposDatabase.cReceiptVoucherHead
      ' The number is added straight into the SQL text; when Open fails, the error text comes from
      ' the record set's last error.
      If objVoucherHead.Open("Select * From ReceiptVoucherHead Where VoucherNo=" & objFlags.m_lVoucherNo, False) Then
        ' A missing transaction is only reported when the voucher exists, so an unknown voucher
        ' number is always reported as not found.
        If objVoucherHead.EOF = False AndAlso objTrans Is Nothing Then
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = EposDatabase.cUsrTxt.NoTransaction
        ElseIf objVoucherHead.EOF = False Then
          Dim objVoucher As New cVoucherPrinting.cVoucherRec()
          objVoucher.m_objHeadRec = New cReceiptVoucherHeadRec
          objVoucher.m_objHeadRec.InitFromDatabase(objVoucherHead)
          objVoucher.m_objBasketTotal = objTrans.BasketTotal(CInt(objVoucher.m_objHeadRec.m_lBasketGroup), True, False)

          Dim objLastLoyalty As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard()
          Dim lCustomerNo As Long = 0
          ' The customer number stays 0 when the transaction has no loyalty card.
          If objLastLoyalty IsNot Nothing Then lCustomerNo = objLastLoyalty.m_lCustomerNo

          ' The printer is created for the till's receipt printer with the current clerk, so
          ' voucher output goes to this till.
          Dim objVoucherPrint As New cVoucherPrinting(Nothing, objThisEcr.ReceiptPrinter, objCurrentClerk, 0, m_szAppPath, lCustomerNo, objThisEcr)
          Dim objResult As cVoucherPrinting.cPrintVoucherResult = objVoucherPrint.PrintVoucher(objVoucher, Nothing, objTrans.TrackName)
          If objResult.m_bError = True Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = objResult.m_szError
          End If
        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = cUsrTxt.Txt("Voucher #1 Not Found", objFlags.m_lVoucherNo)
        End If
      Else
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = objVoucherHead.GetLastError.Description
      End If
      ' Close runs whether Open succeeded or failed.
      objVoucherHead.Close()
    Else
      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
      objReturn.szText = cUsrTxt.Txt("No Voucher Set In Function")
    End If
    Return objReturn
  End Function

  ''' <summary>
  ''' Shows the customer validation reason codes, and when a reason above 0 is chosen records it on
  ''' the transaction with the clerk and any security override. If the Logoff flag is set it then
  ''' raises LogonLogoff with the log-on type. Cancelling, or a reason of 0 or less, returns without
  ''' error.
  ''' </summary>
  Public Function CustomerValidation_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
    Dim objReturn As KEYRETURN_STRUCT = Nothing
    objReturn.szText = String.Empty
    objReturn.szJournalText = String.Empty
    Dim objFlags As New FunctionFlags.cCustomerValidation(objRec)

    Dim objRCodes As SortedList = (New cReasonCodes).SortedCache(cReasonCodes.eReasonCodes.eCustomerValidation, False)
    Dim oItem As cReasonCodesRec
    Dim oRCItem As RoundedListview.RoundedListViewItem
    ' Load
    Dim objList As New ArrayList
    If objRCodes IsNot Nothing Then
      ' The sorted list supplies the reasons in key order, and that order is kept in the dialog.
      For Each objDict As DictionaryEntry In objRCodes
        oItem = objDict.Value
        ' ItemData carries the reason code number; the description is the only visible column.
        oRCItem = New RoundedListview.RoundedListViewItem With {.ItemData = oItem.m_lCodeNo}
        oRCItem.SetItem(1, 1, oItem.Description)
        objList.Add(oRCItem)
      Next
    End If
    If objList.Count > 0 Then
      Dim objListSelection As New frmListSelection With {
        .TitleHeight = 70
      }
      ' The list starts 10 below the title and ends 10 above the form's bottom. For example, a
      ' form 600 high with a title of 70 gives a top of 80 and a height of 600 - 80 - 10 = 510.
      objListSelection.RoundedListview1.Top = objListSelection.TitleHeight + 10
      objListSelection.RoundedListview1.Height = objListSelection.Height - objListSelection.RoundedListview1.Top - 10
      objListSelection.RoundedListview1.ItemPadding = 18
      ' The dialog title comes from the function record's first string value.
      objListSelection.Title = objRec.m_szStringVal1
      objListSelection.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", String.Empty)
      For Each oRCItem In objList
        objListSelection.AddItem(oRCItem)
      Next
      objListSelection.ShowDialog(m_objBaseForm)
      If objListSelection.DialogResult = DialogResult.OK AndAlso objListSelection.SelectedItem IsNot Nothing Then
        Dim lReasonNo As Integer = objListSelection.SelectedItemAsInt
        ' A transaction is only needed once a real reason has been chosen.
        If lReasonNo > 0 AndAlso objTrans Is Nothing Then
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = EposDatabase.cUsrTxt.NoTransaction
        ElseIf lReasonNo > 0 Then
          objTrans.AddCustomerValidation(objJournal, objThisEcr, lReasonNo, 0, objCurrentClerk, objKeyEventArgs.SecurityClerkOverride)
          If objFlags.GetFlag(FunctionFlags.cCustomerValidation.Flags.Logoff) Then
            RaiseEvent LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogOn, False, False, True, False, False, objRearform, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "CustomerVailidation_Function", objThisEcr, False)
          End If
        End If
      End If
      objListSelection.Dispose()
    Else
      ' Only this no-reasons case clears bResetFunctionBarPage; the other paths keep its default.
      objReturn.bResetFunctionBarPage = False
      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
      objReturn.szText = cUsrTxt.Txt("No Reasons To Display")
    End If

    Return objReturn
  End Function

  '*********************************************************************************************
  Public Delegate Sub LoadKeyboardEventHandler(ByVal eType As EposDatabase.cKeyboardHeadRec.eKeyBoardType, ByVal lOffset As Long, ByVal objTrans As EposDatabase.cTransaction)
  ''' <summary>
  ''' Raised by the seating area handler with the keyboard number in lOffset; the subscriber does
  ''' the loading.
  ''' </summary>
  Public Event LoadKeyboard As LoadKeyboardEventHandler

  ' This Event Is Raised To Logon Or Permit Different Operator
  ' bCheckCompulsions should be true - it is done after every Mp3/button press
  ' bFromSignOnCheck should be false - set to true if from the SignOn Check function in loadmainscreens
  ' bShowCantConnectError if true - don't show cantopen logfile error, for backoffice check
  Public Delegate Sub LogonLogoffEventHandler(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, ByVal eType As EposDatabase.cClerkRec.eLogonType, ByVal bCheckCompulsions As Boolean, ByVal bFromSignOnCheck As Boolean, ByVal bShowCantConnectError As Boolean, ByVal bIgnoreRevertBacktoMenuCheck As Boolean, ByVal bIgnoreClerkRestrictions As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, ByVal szFromFunc As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bFromInactiveTimer As Boolean)
  ''' <summary>
  ''' Raised by the customer validation handler, which passes its own name in szFromFunc and all the
  ''' display and device references it received.
  ''' </summary>
  Public Event LogonLogoff As LogonLogoffEventHandler
  '*********************************************************************************************

End Class
