' Handlers for point-of-sale function keys covering ledger deposit lookups, stock balance and
' stock-taking, image distribution, timed events, table plan state, room posting, label printing
' and several full-screen order and wastage views. Each handler builds a KEYRETURN_STRUCT whose
' iRetCode, szText and bResetFunctionBarPage fields tell the caller whether the key succeeded,
' what message to show and whether the function bar should return to its first page. Most handlers
' open a modal dialog owned by m_ObjBaseForm and dispose of it afterwards. Others hand a form to
' ConstructFullScreenForm and return at once. Stock-taking stages its selections in the shared
' m_objCurrentSplitBill before the full-screen entry form opens, and table enabling updates
' m_objTablePlan, the database row and every other terminal, in that order.
Imports System.IO
Imports CustomControl
Imports SoapApis
Imports EposDatabase
Imports EposComms
Imports EposWebComms

Partial Public Class cEposEngine
   Inherits cEngineBase

   ''' <summary>
   ''' Fetches the top five ledger deposit details for the terminal's business date and current
   ''' clock time from the ledger web service, then shows them in a selection form. A service or
   ''' communication error is returned as ResultError and the form is not shown. When the call
   ''' returns nothing but records no exception, the result stays ResultOK and the form opens with
   ''' an empty list.
   ''' </summary>
   Private Function ViewLedgers_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objTrans As cTransaction) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szJournalText = String.Empty
      objKeyReturn.szText = String.Empty
      objKeyReturn.iRetCode = eNumRetCode.ResultOK

      ' The refund state of the current transaction is passed to the ledger form; with no
      ' transaction it is treated as a sale.
      Dim bRefund As Boolean = False
      If objTrans IsNot Nothing Then
         bRefund = objTrans.RefundFlags.IsRefund
      End If

      Dim objLedgerDepositRequests As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
      Dim objResult As SoapApis.LedgerReference.cGetLedgerDepositListResult = objLedgerDepositRequests.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.Top5Details)
      If objResult Is Nothing Then
         ' LastException is only inspected when there is no result object, so its text is appended
         ' to the communication failure message.
         If objLedgerDepositRequests.LastException.Length > 0 Then
            objKeyReturn.bResetFunctionBarPage = False
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = cUsrTxt.Txt("Failed To Communicate To Server") & " " & objLedgerDepositRequests.LastException
         End If
      Else
         ' A result object can still carry a NotOk status, in which case the server's own message
         ' becomes the error text.
         If objResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.NotOk Then
            objKeyReturn.bResetFunctionBarPage = False
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = objResult.m_szMessage
         End If
      End If

      ' The form is only shown when neither check above turned the result into an error.
      If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
         Dim frmLedgers As New frmStockNetSelectLedgerDeposit(0, frmStockNetSelectLedgerDeposit.enumMode.eSelectLedgerCodeMisc, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.ePrintAllCurrent, bRefund)
         Dim camSize As Size = cUtilities.ScaleDimensions(frmLedgers.Size, WorkingArea(), 0)
         ' Widens the scaled form to the working area minus 60 when there is more than 60 pixels
         ' of slack. For example, a working area 1024 wide and a scaled width of 800 gives 224
         ' spare, so the width becomes 964. A scaled width of 1000 leaves only 24 spare and is
         ' kept.
         If (WorkingArea.Width - camSize.Width) > 60 Then
            camSize.Width = WorkingArea.Width - 60   'account for scroll bars plus edge
         End If
         frmLedgers.Size = camSize
         If objResult IsNot Nothing Then
            frmLedgers.InitList(objResult.m_arrRecords)
         Else
            frmLedgers.InitList(Nothing)
         End If
         frmLedgers.BringToFront()
         frmLedgers.ShowDialog(m_ObjBaseForm)
         frmLedgers.Dispose()
         frmLedgers = Nothing
      End If
      ' The request object is disposed on every path, after the form has finished with its
      ' records.
      objLedgerDepositRequests.Dispose()
      objLedgerDepositRequests = Nothing

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Opens the stock balance lookup dialog at a price level taken from the transaction, falling
   ''' back to the terminal default. The sales group configured on the function record decides
   ''' whether browsing is locked to one group.
   ''' </summary>
   Private Function CheckStockBalance_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szJournalText = String.Empty
      objKeyReturn.szText = String.Empty


      Dim iPriceLevelNo As Integer = 0
      If objTrans IsNot Nothing Then
         iPriceLevelNo = objTrans.PriceLevel
      End If
      ' Price levels start at 1, so a missing transaction (level 0) or an unset level uses the
      ' terminal's DefaultPriceLevel.
      If iPriceLevelNo < 1 Then iPriceLevelNo = gblOptions.cThisECR.DefaultPriceLevel
      Dim objflags As New FunctionFlags.cCheckStockBalance(objRec)
      Dim frm As New frmCheckStockBalance(iPriceLevelNo)
      frm.SalesGroup = objflags.m_iSalesGroup
      frm.SearchByPluNumber = objflags.GetFlag(FunctionFlags.cCheckStockBalance.Flags.eCheckShowSearchByPlu)
      ' A configured sales group restricts the dialog to that group and starts directly on PLU
      ' selection. With no group, the user first picks a sales group.
      If objflags.m_iSalesGroup > 0 Then
         frm.SalesGroupOnly = True
         frm.SelectMode = frmCheckStockBalance.eSelectMode.ePlu
      Else
         frm.SalesGroupOnly = False
         frm.SelectMode = frmCheckStockBalance.eSelectMode.eSalesGroup
      End If

      Dim camSize As Size = cUtilities.ScaleDimensions(frm.Size, WorkingArea(), 150)
      frm.Size = camSize
      frm.ShowDialog(m_ObjBaseForm)
      ' Cancelling leaves the function bar on its current page instead of resetting it.
      If frm.DialogResult = Windows.Forms.DialogResult.OK Then
         Dim objPlu As Long = frm.SelectedPlu
      Else
         objKeyReturn.bResetFunctionBarPage = False
      End If
      frm.Dispose()
      frm = Nothing
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Scans every logical drive for five kinds of images and sends any found through DoSendImages.
   ''' A message box shows each non-zero count per drive and type. The key fails with "No Images To
   ''' Send" only when the grand total across all drives and types is zero.
   ''' </summary>
   Private Function UpdateRearImages_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT

      Dim asDrives As String() = Nothing
      Try
         ' Enumerating drives can throw; the exception is asserted and the list left as Nothing,
         ' so the loop is skipped and the total of zero produces the error result.
         asDrives = Directory.GetLogicalDrives()
      Catch ex As Exception
         DoAssert(ex)
         asDrives = Nothing
      End Try

      Dim iCount As Long
      Dim iTotal As Long = 0

      If asDrives IsNot Nothing Then
         ' Each drive is tried for each image type in turn. For example, drive C yielding 3 rear
         ' display images and drive D yielding 2 table plan images gives a total of 5 and two
         ' message boxes.
         For Each szDrive As String In asDrives
            iCount = DoSendImages(szDrive, cImages.eImageType.eRearDisplay)      'rear screen
            If iCount > 0 Then
               iTotal += iCount
               SafeShowMsgBox("Update Images", "Sent " & CStr(iCount) & " Rear Display Images From " & szDrive, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If
            iCount = DoSendImages(szDrive, cImages.eImageType.eSlideShow)
            If iCount > 0 Then
               iTotal += iCount
               SafeShowMsgBox("Update Images", "Sent " & CStr(iCount) & " Screen Saver Images From " & szDrive, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If
            iCount = DoSendImages(szDrive, cImages.eImageType.eRearDisplayPole)    'rear screen
            If iCount > 0 Then
               iTotal += iCount
               SafeShowMsgBox("Update Images", "Sent " & CStr(iCount) & " Screen Saver Images From " & szDrive, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If
            iCount = DoSendImages(szDrive, cImages.eImageType.eSlideShowVideo)
            If iCount > 0 Then
               iTotal += iCount
               SafeShowMsgBox("Update Images", "Sent " & CStr(iCount) & " Screen Saver Images From " & szDrive, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If
            iCount = DoSendImages(szDrive, cImages.eImageType.eTablePlan)      'table plan
            If iCount > 0 Then
               iTotal += iCount
               SafeShowMsgBox("Update Images", "Sent " & CStr(iCount) & " Table Plan Images From " & szDrive, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If

         Next
      End If

      ' iRetCode is not set on success, so the structure's default value is returned when anything
      ' was sent.
      If iTotal = 0 Then
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.Txt("No Images To Send")
      End If
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Enables or disables the timed event named in the function record's flags by saving a
   ''' business-date stamp on it. The change is then broadcast to other terminals and confirmed to
   ''' the user.
   ''' </summary>
   Private Function DisableTimedEvents_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      Dim objFlags As New FunctionFlags.cEnableDisableTimedEvent(objRec)

      Dim objEvent As cTimedEventRec = Nothing
      Dim objEventTable As New cTimedEvent
      ' Event numbers must be positive; zero means the function was configured without an event.
      ' An unknown number is reported separately from a missing one.
      If objFlags.m_lEventNo > 0 Then
         objEvent = objEventTable.FindCache(objFlags.m_lEventNo)
         If objEvent Is Nothing Then
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = cUsrTxt.Txt("Timed Event Not Found")
         End If
      Else
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.Txt("No Timed Event Selected In Function")
      End If
      If objEvent IsNot Nothing Then
         ' Disabling stamps the current business date on the event before saving; enabling (type 0) clears it.
         If objFlags.m_iType = 0 Then
            objEvent.DisableOnBusDay = Nothing
         Else
            objEvent.DisableOnBusDay = gblOptions.cThisECR.BusinessDate
         End If
         ' The UDP toggle job is only sent after the local save succeeds. Its payload is five
         ' line-feed separated fields: event number, type (0 means enable), then business day,
         ' month and year.
         If objEventTable.Save(objEvent) Then
            RunUDPJob(gblOptions.szAppPath, EposComms.cUDPSender.eIRCJobTypes.eToggleTimedEvent, objFlags.m_lEventNo & vbLf & objFlags.m_iType & vbLf & gblOptions.cThisECR.BusinessDate.Day & vbLf & gblOptions.cThisECR.BusinessDate.Month & vbLf & gblOptions.cThisECR.BusinessDate.Year, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eEnableChangeOfBusDateTimedEvents), False, False, cLog.eLogType.eGeneral)
            If objFlags.m_iType = 0 Then
               objKeyReturn.szText = objEvent.m_Description & " Event Enabled"
            Else
               objKeyReturn.szText = objEvent.m_Description & " Event Disabled"
            End If
            SafeShowMsgBox("Timed Events", objKeyReturn.szText, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
            ' Success is set explicitly here, after the message box has shown the enabled or
            ' disabled confirmation.
            objKeyReturn.iRetCode = eNumRetCode.ResultOK
         Else
            objKeyReturn.szText = cUsrTxt.Txt("Failed To Save Timed Event")
            objKeyReturn.iRetCode = eNumRetCode.ResultError
         End If
      End If

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Flips the transaction's priority order flag and redraws the journal so the change is visible.
   ''' Without a transaction the key fails and the function bar page is kept.
   ''' </summary>
   Private Function PriorityOrder_Function(ByVal objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      If objTrans IsNot Nothing Then
         If objTrans.PriorityOrder Then
            objTrans.PriorityOrder = False
         Else
            objTrans.PriorityOrder = True
         End If
         objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eNoChange, Nothing)
      Else
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.NoTransaction
         objKeyReturn.bResetFunctionBarPage = False
      End If
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Starts a transfer, delivery or stock count entry. A selection dialog first gathers location,
   ''' category, supplier and note number into m_objCurrentSplitBill. The entry form matching the
   ''' module in the function flags then opens only when that module's required fields are filled.
   ''' </summary>
   Private Function StockTaking_Function(ByVal objRec As cFunctionsRec, ByRef objTrans As cTransaction, ByVal objCurrentClerk As cClerkRec, ByVal bCallBack As Boolean) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      ' A fresh key press clears the staged selections so an earlier run's values are not reused.
      ' A callback keeps them, and the stored location is passed to the selection dialog.
      If bCallBack = False Then
         m_objCurrentSplitBill.m_szLocation = ""
         m_objCurrentSplitBill.m_lStockCat = 0
         m_objCurrentSplitBill.m_szSupplier = ""
         m_objCurrentSplitBill.m_szNoteNumber = ""
      End If

      ' The internet check comes before the program mode check, so a connection problem is
      ' reported even in program mode.
      If InterNetOK = False Then
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = "There Is A Problem With The Internet Connection"
      ElseIf CurrentMode = eMode.eProgramMode Then
         objKeyReturn.szText = cUsrTxt.Txt("Not Allowed In Program Mode")
         objKeyReturn.iRetCode = eNumRetCode.ResultError
      Else
         Dim objFlags As New FunctionFlags.cStockTaking(objRec)
         Dim frmGetStockTakingUpdate As New frmGetStockTakingUpdates(objFlags.m_eModule, m_objCurrentSplitBill.m_szLocation)
         frmGetStockTakingUpdate.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
         frmGetStockTakingUpdate.ShowDialog(m_ObjBaseForm)
         Dim eResult As Windows.Forms.DialogResult = frmGetStockTakingUpdate.DialogResult
         ' Only an OK result copies the dialog's choices into the shared split bill state; any
         ' other result leaves it untouched and no entry form opens.
         Select Case eResult
            Case Windows.Forms.DialogResult.OK
               m_objCurrentSplitBill.m_objFunctionsRec = objRec
               m_objCurrentSplitBill.m_lStockCat = frmGetStockTakingUpdate.Category
               m_objCurrentSplitBill.m_szLocation = frmGetStockTakingUpdate.LocationCode
               m_objCurrentSplitBill.m_szSupplier = frmGetStockTakingUpdate.SupplierCode
               m_objCurrentSplitBill.m_szNoteNumber = frmGetStockTakingUpdate.NoteNumber
         End Select
         frmGetStockTakingUpdate.Dispose()
         frmGetStockTakingUpdate = Nothing

         If eResult = Windows.Forms.DialogResult.OK Then
            Select Case objFlags.m_eModule
               ' A transfer needs a location and a note number. If either is empty nothing opens
               ' and the result keeps its empty text and default return code.
               Case FunctionFlags.cStockTaking.eStockTakingType.eTransfer
                  If m_objCurrentSplitBill.m_szLocation.Length > 0 AndAlso m_objCurrentSplitBill.m_szNoteNumber.Length > 0 Then
                     m_objCurrentSplitBill.m_objFunctionsRec = objRec
                     ' The current mode is saved as the mode to return to, and the transaction and
                     ' clerk are stored so the full-screen entry form can hand back to them.
                     m_objCurrentSplitBill.m_eReturnMode = CurrentMode
                     m_objCurrentSplitBill.m_eMode = eContainterForm.eStockTaking_EnterCount
                     m_objCurrentSplitBill.m_objTrans = objTrans
                     m_objCurrentSplitBill.m_objCurrentClerk = objCurrentClerk
                     ConstructFullScreenForm(objKeyReturn, eContainterForm.eStockTaking_EnterCount, New frmEnterTransfer(m_objCurrentSplitBill.m_szLocation, m_objCurrentSplitBill.m_szNoteNumber, objFlags.GetFlag(FunctionFlags.cStockTaking.Flags.eShowTransferContents), objCurrentClerk, objFlags.m_eEntryMethod), objTrans)
                  End If
               ' A delivery needs a supplier, a location and a note number before frmEnterDelivery
               ' is built.
               Case FunctionFlags.cStockTaking.eStockTakingType.eDelivery
                  If m_objCurrentSplitBill.m_szSupplier.Length > 0 AndAlso
                           m_objCurrentSplitBill.m_szLocation.Length > 0 AndAlso
                           m_objCurrentSplitBill.m_szNoteNumber.Length > 0 Then
                     m_objCurrentSplitBill.m_objFunctionsRec = objRec
                     m_objCurrentSplitBill.m_eReturnMode = CurrentMode
                     m_objCurrentSplitBill.m_eMode = eContainterForm.eStockTaking_EnterCount
                     m_objCurrentSplitBill.m_objTrans = objTrans
                     m_objCurrentSplitBill.m_objCurrentClerk = objCurrentClerk
                     ConstructFullScreenForm(objKeyReturn, eContainterForm.eStockTaking_EnterCount, New frmEnterDelivery(m_objCurrentSplitBill.m_szLocation, m_objCurrentSplitBill.m_szSupplier, m_objCurrentSplitBill.m_szNoteNumber, objFlags.m_eEntryMethod), objTrans)
                  End If
               ' A stock count needs a positive category and a location; supplier and note number
               ' are not used.
               Case FunctionFlags.cStockTaking.eStockTakingType.eStockCount
                  If m_objCurrentSplitBill.m_lStockCat > 0 AndAlso
                     m_objCurrentSplitBill.m_szLocation.Length > 0 Then
                     m_objCurrentSplitBill.m_objFunctionsRec = objRec
                     m_objCurrentSplitBill.m_eReturnMode = CurrentMode
                     m_objCurrentSplitBill.m_eMode = eContainterForm.eStockTaking_EnterCount
                     m_objCurrentSplitBill.m_objTrans = objTrans
                     m_objCurrentSplitBill.m_objCurrentClerk = objCurrentClerk
                     ConstructFullScreenForm(objKeyReturn, eContainterForm.eStockTaking_EnterCount, New frmEnterStockCount(m_objCurrentSplitBill.m_szLocation, m_objCurrentSplitBill.m_lStockCat, objFlags.m_eEntryMethod), objTrans)
                  End If
               ' Any other module value is reported as not supported.
               Case Else
                  objKeyReturn.szText = cUsrTxt.Txt("Not Supported")
                  objKeyReturn.iRetCode = eNumRetCode.ResultError
            End Select
         End If
      End If

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Sets a table's disabled state in three steps: the in-memory plan, then the matching
   ''' TablePlanDet row, then a job to all terminals. The broadcast only happens when the database
   ''' row was actually written.
   ''' </summary>
   Private Function EnableDisableTable(ByRef objTablePlan As TablePlan, ByRef objTableSelected As TablePlanDetRec, ByVal bDisabled As Boolean) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      Dim objTablesDets As New cTablePlanDet
      ' The in-memory plan is updated even when the database row is later not found or not
      ' changed.
      If objTablePlan IsNot Nothing Then
         objTablePlan.SetDisabled(objTableSelected, bDisabled, TablePlanMode)
      End If

      Dim bUpdate As Boolean = False
      ' The row is matched on both level and table number, since table numbers are only identified
      ' within a level.
      If objTablesDets.Open("Select * From TablePlanDet Where LevelNo=" & objTableSelected.m_lLevelNo & " AND TableNo=" & objTableSelected.m_lTableNo, False) Then
         If objTablesDets.EOF = False Then
            objTablesDets.Edit()
            objTablesDets.SetFields("TableDisabled", bDisabled)
            ' Writing is skipped when the stored flag already equals bDisabled, which also
            ' suppresses the broadcast below.
            If objTablesDets.DataHasChanged Then
               bUpdate = objTablesDets.Update()
            End If
         End If
      End If
      objTablesDets.Close()

      If bUpdate Then
         Dim objTCP As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
         ' The payload is level, table and the numeric form of the flag, separated by ChrW(2). For
         ' example, level 1 table 12 being disabled gives "1", "12" and the flag joined by that
         ' character.
         Dim szData As String = objTableSelected.m_lLevelNo.ToString & ChrW(2) & objTableSelected.m_lTableNo.ToString & ChrW(2) & cUtilities.BoolToNumber(bDisabled)
         objTCP.RunJobAllTerminals(True, cTCPServer2.IRCJobTypes.eSetTableDisabled, szData)
      End If

      ' The returned structure carries no error even when the row was missing or the update
      ' failed.
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Toggles the selected table's disabled state, but only while the table plan is shown and a
   ''' table with a positive number is selected. Disabled tables are always re-enabled, while
   ''' enabled tables are only disabled when nobody is seated.
   ''' </summary>
   Private Function EnableDisableTable_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      If TablePlanMode Then
         Dim objTable As TablePlanDetRec = m_objTablePlan.SelectedTable
         If objTable IsNot Nothing Then
            If objTable.m_lTableNo > 0 Then
               ' Re-enabling is allowed regardless of seating. Disabling a seated table is refused
               ' so an open table cannot disappear from use.
               If objTable.m_bTableDisabled Then
                  objKeyReturn = EnableDisableTable(m_objTablePlan, objTable, False)
               Else
                  If objTable.IsSeated = False Then
                     objKeyReturn = EnableDisableTable(m_objTablePlan, objTable, True)
                  Else
                     objKeyReturn.iRetCode = eNumRetCode.ResultError
                     objKeyReturn.szText = cUsrTxt.Txt("Only Allowed If Table Not Open")
                  End If
               End If
            Else
               objKeyReturn.iRetCode = eNumRetCode.ResultError
               objKeyReturn.szText = cUsrTxt.Txt("Invalid Table Number")
            End If
         Else
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = cUsrTxt.Txt("No Table Selected")
         End If
      Else
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.Txt("Only Allowed In Table Plan")
      End If

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Reads the display mode from the function record and passes it on to toggle what the table
   ''' plan shows on each table.
   ''' </summary>
   Private Function TableInfo_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      Dim objFlags As New FunctionFlags.cShowTableInfo(objRec)
      SetShowTableInfoMode(objFlags.m_eMode)

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Chooses the data each table on the plan displays, treating a repeated press of the same mode
   ''' as switching it off. For example, pressing Table Time while Table Time is shown sets eNone,
   ''' and pressing Name instead switches to Name.
   ''' </summary>
   Private Sub SetShowTableInfoMode(ByVal eMode As FunctionFlags.cShowTableInfo.eMode)
      Dim eShowMode As TablePlan.eShowDataMode = TablePlan.eShowDataMode.eNone
      Select Case eMode
         Case FunctionFlags.cShowTableInfo.eMode.eNoChange
            eShowMode = TablePlan.eShowDataMode.eNone
         Case FunctionFlags.cShowTableInfo.eMode.eTableAmount,
              FunctionFlags.cShowTableInfo.eMode.eTableTime,
              FunctionFlags.cShowTableInfo.eMode.eTableGuests,
              FunctionFlags.cShowTableInfo.eMode.eBookingTime,
              FunctionFlags.cShowTableInfo.eMode.eRoomNumber,
              FunctionFlags.cShowTableInfo.eMode.eOrderNumber,
              FunctionFlags.cShowTableInfo.eMode.eName
            ' The listed modes are assigned across enum types by their underlying values, so the
            ' two enums must keep matching values for these members.
            eShowMode = eMode

      End Select
      ' eNoChange and any unlisted mode map to eNone, which ends in eNone whatever was shown
      ' before.
      If eShowMode = m_objTablePlan.ShowDataMode Then
         m_objTablePlan.ShowDataMode = TablePlan.eShowDataMode.eNone
      Else
         m_objTablePlan.ShowDataMode = eShowMode
      End If
   End Sub

   ''' <summary>
   ''' Shows the terminal communications test form modally and disposes of it after it closes; the
   ''' result is always the default success.
   ''' </summary>
   Private Function EcrStatusView_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      Dim frm As New frmCommsTest
      frm.ShowDialog(m_ObjBaseForm)

      frm.Dispose()

      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Attaches a room customer to the transaction after prompting through EnterRoom. Only one room
   ''' customer line is allowed per transaction, and a room that refuses postings is rejected.
   ''' </summary>
   Private Function EnterRoomNo_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty

      Dim objItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eRoomCustomer)
      If objItem Is Nothing Then
         ' EnterRoom is called with no preset room number and a zero amount, so the room is chosen
         ' interactively.
         Dim objEnterRoomResult As cEnterRoomResult = EnterRoom(String.Empty, objCurrentClerk, 0D, objThisEcr, String.Empty)
         ' On error, the message, message box title and function bar reset choice all come from
         ' the room lookup result.
         If objEnterRoomResult.m_bError Then
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = objEnterRoomResult.m_szError
            objKeyReturn.szMsgBoxTitleText = objEnterRoomResult.m_szMsgBoxTitleText
            objKeyReturn.bResetFunctionBarPage = objEnterRoomResult.m_bResetFunctionBarPage
         ElseIf objEnterRoomResult.m_bNoPostingAlllowed Then
            objKeyReturn.iRetCode = eNumRetCode.ResultError
            objKeyReturn.szText = cUsrTxt.Txt("No Posting Allowed On Room")
         Else
            objKeyReturn.iRetCode = eNumRetCode.ResultOK
            ' The room, guest, folio, booking, balance and credit limit details from the lookup,
            ' along with the display and broadcast devices, are passed to AddRoomCustomer, which
            ' adds the room line to the transaction and journal.
            objTrans.AddRoomCustomer(objJournal, CurrencySymbol, objEnterRoomResult.RoomNo, objEnterRoomResult.SiteID, objEnterRoomResult.m_iPersonID, objEnterRoomResult.m_iEventModuleID, objEnterRoomResult.AreaID, objEnterRoomResult.m_szGuestName, objEnterRoomResult.m_szFolioID, objEnterRoomResult.m_szBookingRef, objEnterRoomResult.m_dOpeningBalance, objThisEcr, objCurrentClerk, m_objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objEnterRoomResult.m_objRoomSiteDetailsRec.RoomsPrinter, objEnterRoomResult.m_dCreditLimit, objEnterRoomResult.m_lHotelID, objEnterRoomResult.m_lReservationID, objEnterRoomResult.m_iProfileID, objEnterRoomResult.m_szInquiryInformation, objEnterRoomResult.m_iRequestType, objEnterRoomResult.m_szSurname, objEnterRoomResult.m_objRoomSiteDetailsRec.m_lSiteID)
         End If
      Else
         ' The existing room number is included so the user knows which room is already attached.
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.Txt("Already Using Room " & objItem.RoomNo)
      End If
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Opens the label printing dialog at the terminal's default price level with the function's
   ''' print flags. It starts on sales group selection and closes itself after the configured dialog
   ''' timeout.
   ''' </summary>
   Private Function PrintLabels_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty
      Dim objFlags As New FunctionFlags.cPrintLabels(objRec)
      Dim frmPrintLabels As New frmPrintLabels(objThisEcr.DefaultPriceLevel, objFlags)
      Dim camSize As Size = cUtilities.ScaleDimensions(frmPrintLabels.Size, WorkingArea(), 150)
      frmPrintLabels.Size = camSize
      frmPrintLabels.SelectMode = frmPrintLabels.eSelectMode.eSalesGroup
      frmPrintLabels.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
      frmPrintLabels.ShowDialog(m_ObjBaseForm)
      ' Whatever the dialog outcome, the key returns the default success result.
      frmPrintLabels.Dispose()
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Shows the wastage book as a full-screen form for the current clerk; without a clerk the key
   ''' fails.
   ''' </summary>
   Private Function ViewWastageRecord_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty
      If objCurrentClerk IsNot Nothing Then
         ConstructFullScreenForm(objKeyReturn, eContainterForm.eShowWastageRecord, New frmWastageBook(objCurrentClerk), objTrans)
      Else
         objKeyReturn.iRetCode = eNumRetCode.ResultError
         objKeyReturn.szText = cUsrTxt.Txt("No Clerk")
      End If
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Shows kiosk orders full screen in the base currency, passing this engine to the form along
   ''' with the clerk.
   ''' </summary>
   Private Function ViewKioskOrders_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty
      ConstructFullScreenForm(objKeyReturn, eContainterForm.eShowKioskOrders, New frmKioskOrders(objCurrentClerk, BaseCurrency, Me), objTrans)
      Return objKeyReturn
   End Function

   ''' <summary>
   ''' Shows in-store orders full screen in the same way, with the clerk, base currency and this
   ''' engine.
   ''' </summary>
   Private Function ViewInStoreOrders_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
      Dim objKeyReturn As New KEYRETURN_STRUCT
      objKeyReturn.szText = String.Empty
      objKeyReturn.szJournalText = String.Empty
      ConstructFullScreenForm(objKeyReturn, eContainterForm.eShowInStoreOrders, New frmInStoreOrders(objCurrentClerk, BaseCurrency, Me), objTrans)
      Return objKeyReturn
   End Function

End Class
