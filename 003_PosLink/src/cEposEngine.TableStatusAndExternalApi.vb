' Handles five function-key actions for the POS engine: setting a reservation status, starting a
' remote-support tool, changing two settings on the Pepper ordering service, paying part of a
' transaction from an employee balance, and opening a preset track. Every method builds a
' PosLink.KEYRETURN_STRUCT and returns it to the key dispatcher. On failure a method sets iRetCode
' to ResultError, usually with a message in szText. Most configuration comes from the
' cFunctionsRec attached to the pressed key. Choices the record leaves open are asked for in modal
' dialogs owned by m_ObjBaseForm. Reservation updates go through the shared m_objResInterface, and
' the employee-balance payment must check before it adds the media line and commit afterwards.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.cTransaction
Imports EposDatabase.FunctionFlags
Imports CustomControl
Imports System.Windows.Forms
Imports PosLink.mainModule
Imports SoapApis.EposInterfaces
Imports System.IO

Partial Public Class cEposEngine
	Inherits PosLink.cEngineBase

#Region "Core Methods"
  ''' <summary>
  ''' Sets the status of the reservation linked to a table's transaction. The status comes from the
  ''' key's configuration or, if that is NotSet, from a pick list supplied by the reservation
  ''' interface. In table-plan mode the target is the table picked on the plan. Otherwise it is the
  ''' current transaction.
  ''' </summary>
  Private Function UpdateTableStatus_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As PosLink.KEYRETURN_STRUCT

    ' The struct starts zeroed. The two text fields are set to empty strings so callers can append
    ' to them or show them without a Nothing check.
    Dim objReturn As PosLink.KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty

    Dim eStatus As EposDatabase.cTransaction.eNumResStatus

    eStatus = New EposDatabase.FunctionFlags.cUpdateTableStatus(objRec).m_eStatus

    ' MoveFromTable is cleared on every call, before any branch, whatever the outcome.
    Me.MoveFromTable = Nothing

    ' NotSet means the key record does not fix a status, so the clerk must choose one here.
    If eStatus = EposDatabase.cTransaction.eNumResStatus.NotSet Then

      Dim colStatus As ArrayList = Nothing
      ' With no reservation interface, colStatus stays Nothing and the call ends with "No Status
      ' To Select".
      If m_objResInterface Is Nothing = False Then colStatus = m_objResInterface.GetStatusItems
      If colStatus Is Nothing = False AndAlso colStatus.Count > 0 Then

        Dim objSelect As New PosLink.frmListSelection

        objSelect.Title = cUsrTxt.Txt("Select Status")
        objSelect.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Status")

        Dim objItem As RoundedListview.RoundedListViewItem

        For Each objItem In colStatus

          objSelect.AddItem(objItem)

        Next

        objSelect.ShowDialog(m_ObjBaseForm)
        If objSelect.DialogResult = DialogResult.OK Then
          ' The selected list item's value becomes the status. Option Strict Off allows the
          ' implicit conversion to the enum.
          eStatus = objSelect.SelectedItem
        Else
          ' Cancelling the list is an error with empty text. The function bar page is kept, so the
          ' clerk can press the key again.
          objReturn.bResetFunctionBarPage = False
          objReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
        End If


        objSelect.Dispose()
        objSelect = Nothing

      Else
        objReturn.bResetFunctionBarPage = False
        objReturn.szText = "No Status To Select"
        objReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
      End If

    End If

    ' The status update runs only when the prompt step has not failed. A status preset on the key
    ' skips the prompt and always reaches this point.
    If objReturn.iRetCode = EngineEnums.eNumRetCode.OK Then

      If TablePlanMode = True Then

        ' In table-plan mode, the table chosen on the plan is the one to act on, not the
        ' transaction currently on screen.
        Dim objSelTable As TablePlanDetRec = m_objTablePlan.SelectedTable

        Dim objOpenTrans As cTransaction = Nothing
        Dim bAlreadyOpen As Boolean = False
        If objSelTable Is Nothing = False Then

          ' A table number of zero or less is treated the same as no selection.
          If objSelTable.m_lTableNo > 0 Then

            Dim objTrack As New cTracking

            If Not objTrans Is Nothing Then
              ' If the open transaction already tracks this table, it is reused. bAlreadyOpen then
              ' keeps the store step below from saving a track that this method did not open.
              If objTrans.IsTrack(cTransaction.eTrackType.Table, objSelTable.m_lTableNo) = True Then
                objOpenTrans = objTrans
                bAlreadyOpen = True
              End If
            End If

            If objOpenTrans Is Nothing Then
              ' Otherwise the table's stored track is opened. If the returned m_objTrans is
              ' Nothing, the branch below reports "Cannot Open Table" with the table number.
              objOpenTrans = objTrack.GetTrack(Nothing, False, cTransaction.eTrackType.Table, objSelTable.m_lTableNo, False, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, 0, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, Nothing, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, mainModule.gblOptions.cThisECR, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, "DutchPrint_Function", GetCurrentSession, mainModule.gblOptions.szAppPath).m_objTrans
            End If

            If objOpenTrans Is Nothing = False Then

              ' An empty ResCheckID means the transaction has no reservation to update.
              If objOpenTrans.ResCheckID.Length > 0 Then

                If m_objResInterface Is Nothing = False Then

                  Dim objUpdateStatusResult As cResTableInterface.cUpdateStatusResult
                  ' The final True argument is passed the same way in both branches. The result's
                  ' error state decides whether to show the new status description or the
                  ' interface's own error text.
                  objUpdateStatusResult = m_objResInterface.UpdateStatus(objOpenTrans, objCurrentClerk, eStatus, True)

                  If objUpdateStatusResult.m_eErrorState = cResTableInterface.eNumErrorState.eNoError Then

                    objReturn.szText = "Reservation Status Set To " & objUpdateStatusResult.m_szStatusDescription
                    objReturn.szMsgBoxTitleText = "Status"
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                    ' bShowTextIfOKResult makes the confirmation message appear even though the
                    ' result is OK.
                    objReturn.bShowTextIfOKResult = True

                  Else
                    objReturn.bResetFunctionBarPage = False
                    objReturn.szText = objUpdateStatusResult.m_szError
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                  End If

                End If

              Else
                objReturn.bResetFunctionBarPage = False
                objReturn.szText = cUsrTxt.Txt("No Reservation Linked To Transaction")
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
              End If

              ' A track opened just for this update is stored back whether the reservation update
              ' succeeded, failed or found no reservation link.
              If bAlreadyOpen = False Then

                Me.StoreTrack(objTrack, objJournal, objOpenTrans, , True, True, , , , , True, , , m_objResInterface, m_ObjBaseForm, , objCurrentClerk, objRearForm, , , m_objBillLodege, mainModule.gblOptions.cThisECR, m_objPosError, "DutchPrintBill_Function", bUnattended, m_objTabNotifications, mainModule.gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)

              End If

            Else
              objReturn.bResetFunctionBarPage = False
              objReturn.szText = cUsrTxt.Txt("Cannot Open Table") & " " & CStr(objSelTable.m_lTableNo)
              objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If

            ' The tracking object is disconnected on every path once a table number was valid,
            ' including when the table could not be opened.
            objTrack.Disconnect()

          Else
            objReturn.bResetFunctionBarPage = False
            objReturn.szText = cUsrTxt.Txt("No Table Selected")
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          End If

        Else
          objReturn.bResetFunctionBarPage = False
          objReturn.szText = cUsrTxt.Txt("No Table Selected")
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

      Else

        ' Outside table-plan mode, the update applies to the transaction currently in progress,
        ' which must exist.
        If objTrans Is Nothing = False Then

          If objTrans.ResCheckID.Length > 0 Then

            If m_objResInterface Is Nothing = False Then

              Dim objUpdateStatusResult As cResTableInterface.cUpdateStatusResult
              objUpdateStatusResult = m_objResInterface.UpdateStatus(objTrans, objCurrentClerk, eStatus, True)

              If objUpdateStatusResult.m_eErrorState = cResTableInterface.eNumErrorState.eNoError Then

                objReturn.szText = "Reservation Status Set To " & objUpdateStatusResult.m_szStatusDescription
                objReturn.szMsgBoxTitleText = "Status"
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                objReturn.bShowTextIfOKResult = True

              Else
                objReturn.bResetFunctionBarPage = False
                objReturn.szText = objUpdateStatusResult.m_szError
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
              End If

            End If

          Else
            objReturn.bResetFunctionBarPage = False
            objReturn.szText = cUsrTxt.Txt("No Reservation Linked To Transaction")
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          End If

        Else
          objReturn.bResetFunctionBarPage = False
          objReturn.szText = cUsrTxt.NoTransaction
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

      End If

    End If

    Return objReturn

  End Function

  ''' <summary>
  ''' Brings the TeamViewer QuickSupport executable to the front, or starts it. It first offers to
  ''' install the executable from the application folder if it is missing.
  ''' </summary>
  Public Function AccessTeamviewer_Function() As PosLink.KEYRETURN_STRUCT

    Dim objReturn As PosLink.KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty

    Const strFilename As String = "teamviewerqs.exe"

    ' The executable is looked for only in the application path from global options.
    Dim strFullFile As String = gblOptions.szAppPath & strFilename

    If cUtilities.FileExists(strFullFile) = False Then
      ' When the file is missing, the install dialog is shown modally.
      Dim frm As New frmInstallSoftware(frmInstallSoftware.eInstallType.eAccessTeamviewer, False, True)
      frm.ShowDialog(Me.m_ObjBaseForm)
      frm.Dispose()
    End If

    ' The file check is repeated after the install dialog, so a successful install lets the tool
    ' start in the same key press. A declined or failed install ends with "File Not Found".
    If cUtilities.FileExists(strFullFile) = True Then

      Dim colTeamViewerProcess() As String = New String() {"TeamViewer.exe"}
      Dim colProcesses As ArrayList = cUtilities.GetProcesses(colTeamViewerProcess)

      ' If a TeamViewer.exe process is already running, it is activated instead of launching
      ' another copy. Note that the name checked differs from the file that is launched.
      If colProcesses.Count > 0 Then
        cUtilities.ActivateProcesses(colTeamViewerProcess)

      Else

        Dim objRunProg As New cRunProgram
        ' The program is run from the application path, which is also its working directory. Any
        ' failure text comes back in m_szError.
        Dim objResult As cRunProgram.cRunProgramResult = objRunProg.RunProgram(gblOptions.szAppPath, strFilename, String.Empty, Nothing, cRunProgram.eWindowStyle.Normal, gblOptions.szAppPath, True, True)

        If objResult.m_bOK = True Then

          ' After a successful launch, the same process name is activated so its window comes to
          ' the front.
          cUtilities.ActivateProcesses(colTeamViewerProcess)

        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = objResult.m_szError
        End If

      End If
    Else
      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
      objReturn.szText = "File Not Found: " & strFilename
    End If

    Return objReturn

  End Function

  ''' <summary>
  ''' Runs the external-API action chosen in the key's function record. Two methods are implemented,
  ''' both against the Pepper ordering service; any other method value returns an error.
  ''' </summary>
  Private Function ExternalAPIFunction_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, _
                                                     ByVal objThisEcr As cECRRec, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean) As PosLink.KEYRETURN_STRUCT


    Dim objReturn As PosLink.KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty

    ' The API method is read from the function record. None means the key was set up without one.
    Dim eMethod As cExternalAPIFunction.eAPIMethod = New cExternalAPIFunction(objRec).m_eMethod

    Select Case eMethod

      Case cExternalAPIFunction.eAPIMethod.PepperBusyLevel

        ' The Pepper interface settings are loaded again on each key press. The request object
        ' combines them with this terminal's number, description and terminal code and with global
        ' location and company codes.
        Dim objAPI As EposDatabase.cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath), EposDatabase.cInterfaces.cPepperInterface)
        Dim objPepper As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objAPI.MenuURL, objAPI.ApplicationID, objAPI.APIToken, objAPI.LocationID, objAPI.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

        ' The current level is fetched first. It is shown in the prompt, and it is the baseline
        ' for deciding whether anything needs to change.
        Dim objCurrentResult As cPepperRequests.cGetBusyLevelResult = objPepper.GetBusyLevel()

        If objCurrentResult.m_bError = False Then

          Dim szMode As String = String.Empty
          ' A level outside the three listed leaves szMode empty, so the prompt shows no current
          ' mode.
          Select Case objCurrentResult.m_eLevel
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eQuiet
              szMode = " - " & "Current Mode : Quiet"
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eStandard
              szMode = " - " & "Current Mode : Standard"
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eBusy
              szMode = " - " & "Current Mode : Busy"
          End Select

          Dim frm As New frmMsgBox("Pepper Busy Level", "Set Busy Level" & szMode)

          frm.ButtonText(1, "Quiet")
          frm.ButtonText(2, "Standard")
          frm.ButtonText(3, "Busy")


          ' After 30 seconds the box closes as if button 5 were pressed. No case below maps button
          ' 5, so a timeout leaves the level unchanged.
          frm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton5)


          Dim bResult As frmPopupBase.eButtonSelected
          frm.ShowDialog(m_ObjBaseForm)

          ' When the dialog does not return OK, bResult keeps its default value.
          If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            bResult = frm.ButtonSelected
          End If
          frm.Dispose()
          frm = Nothing


          ' eNewLevel starts at the current level. A cancel, a timeout or any unmapped button
          ' therefore ends with no change and no error.
          Dim eNewLevel As cPepperRequests.cGetBusyLevelResult.eBusyLevel = objCurrentResult.m_eLevel

          Select Case bResult
            Case frmPopupBase.eButtonSelected.eButton1
              eNewLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eQuiet
            Case frmPopupBase.eButtonSelected.eButton2
              eNewLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eStandard
            Case frmPopupBase.eButtonSelected.eButton3
              eNewLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eBusy
          End Select

          ' SetBusyLevel is called only when the chosen level differs. For example, choosing Busy
          ' when the level is already Busy sends no request.
          If eNewLevel <> objCurrentResult.m_eLevel Then
            objCurrentResult = objPepper.SetBusyLevel(eNewLevel)

            ' Only a failed set changes the return code. A successful set returns the struct with
            ' its empty text.
            If objCurrentResult.m_bError = True Then
              objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
              objReturn.szText = objCurrentResult.m_szError
            End If
          End If

        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = objCurrentResult.m_szError
        End If
        ' The request object is disposed on both the success and error paths of this case.
        objPepper.Dispose()

      Case cExternalAPIFunction.eAPIMethod.PepperOrderStatus

        Dim objAPI As EposDatabase.cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath), EposDatabase.cInterfaces.cPepperInterface)
        Dim objPepper As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objAPI.MenuURL, objAPI.ApplicationID, objAPI.APIToken, objAPI.LocationID, objAPI.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

        ' Works like the busy-level case, but with two states mapped to buttons 1 and 2.
        Dim objCurrentResult As cPepperRequests.cGetOrderActiveStatusResult = objPepper.GetOrderActiveStatus()

        If objCurrentResult.m_bError = False Then

          Dim szMode As String = String.Empty
          Select Case objCurrentResult.m_eStatus
            Case cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eActive
              szMode = " - " & "Current Mode : Enabled"
            Case cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eDisabled
              szMode = " - " & "Current Mode : Disabled"
          End Select

          Dim frm As New frmMsgBox("Pepper Order Status", "Set Ordering Status" & szMode)

          frm.ButtonText(1, "Enabled")
          frm.ButtonText(2, "Disabled")


          ' A timeout presses button 5, which matches neither state, so the ordering status is
          ' left as it is.
          frm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton5)


          Dim bResult As frmPopupBase.eButtonSelected
          frm.ShowDialog(m_ObjBaseForm)

          If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            bResult = frm.ButtonSelected
          End If
          frm.Dispose()
          frm = Nothing


          Dim eNewLevel As cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus = objCurrentResult.m_eStatus

          Select Case bResult
            Case frmPopupBase.eButtonSelected.eButton1
              eNewLevel = cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eActive
            Case frmPopupBase.eButtonSelected.eButton2
              eNewLevel = cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eDisabled

          End Select

          ' A request is sent only when the chosen state differs from the one just read.
          If eNewLevel <> objCurrentResult.m_eStatus Then
            objCurrentResult = objPepper.SetOrderActiveStatus(eNewLevel)

            If objCurrentResult.m_bError = True Then
              objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
              objReturn.szText = objCurrentResult.m_szError
            End If
          End If

        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = objCurrentResult.m_szError
        End If
        ' Disposed whichever branch ran.
        objPepper.Dispose()

      ' None means the key record was saved without an API method.
      Case cExternalAPIFunction.eAPIMethod.None
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = "Method Not Set In Function"
      Case Else
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = "Not Supported"
    End Select

    Return objReturn
  End Function

  ''' <summary>
  ''' Adds a payment line for the key's configured media and charges it to an employee balance. The
  ''' amount comes from the keypad or from a prompt. The balance is checked before the media line is
  ''' processed and committed only after that line succeeds.
  ''' </summary>
  Private Function DeductEmployeeBalance_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, _
                                                  ByVal objThisEcr As cECRRec, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean) As PosLink.KEYRETURN_STRUCT


    Dim objReturn As PosLink.KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty

    ' The media number to pay with is read from the key's function record.
    Dim objTypeDetail As New cDeductEmployeeBalance(objRec)


    If objTrans Is Nothing = False Then

      ' A media number of zero or less means none was set on the key.
      If objTypeDetail.m_lMediaNo > 0 Then

        ' The media record is looked up in the media cache. An unknown number reports "Media Not
        ' Found".
        Dim objMedia1 As cMediaRec = New cMedia().FindCache(objTypeDetail.m_lMediaNo)

        If objMedia1 Is Nothing = False Then

          ' A media whose own type is EmployeeCash is rejected. Only other media types may be used
          ' with this key.
          If objMedia1.MediaType <> cMediaRec.eNumMediaTypes.EmployeeCash Then

            ' A value already typed on the keypad is used as the amount. Only when it is zero is
            ' the clerk asked to enter one.
            Dim dblValue As Double = KeyPadValue()

            If dblValue = 0 Then

              ' The entry form takes a number with two decimal places and closes after the global
              ' dialog timeout. A cancel or timeout leaves dblValue at zero.
              Dim frm1 As New frmEntry(cUsrTxt.Txt("Enter Amount"), cMagCardConfig.eNumCardTypes.MagCardNotSet, EntryType.eNumerical, False, False, String.Empty)
              frm1.DecimalPlaces = 2
              frm1.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
              frm1.ShowDialog(m_ObjBaseForm)
              If frm1.DialogResult = System.Windows.Forms.DialogResult.OK Then
                dblValue = frm1.ReturnValue
              End If
              frm1.Dispose()
              frm1 = Nothing

            End If

            ' A zero amount, whether left by the keypad or by a cancelled prompt, ends with
            ' ResultError and no message text.
            If dblValue <> 0 Then

              Dim objResult1 As cGetTotalsResult = objTrans.GetTotals
              ' The amount may not exceed what is left to pay. For example, with 12.50 to pay,
              ' entering 15 is refused with "Value Cannot Be > " followed by the formatted 12.50.
              ' Entering exactly 12.50 is accepted.
              If dblValue > CDbl(objResult1.m_dTotalToPay) Then
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("Value Cannot Be > " & FormatNumber(objResult1.m_dTotalToPay))
              Else

                Dim objResultEmp As cMediaCardResult
                ' The employee balance is checked first. Its result object is kept and passed to
                ' the commit step later, and any check failure returns its text before the
                ' transaction is touched.
                objResultEmp = HandleEmployeeCashMedia_Check(objThisEcr, objJournal, objTrans, dblValue, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended)
                If objResultEmp.m_iRetCode = EngineEnums.eNumRetCode.OK Then

                  ' The security record follows the clerk's level at this terminal and is passed
                  ' to ProcessMediaFunction.
                  Dim objSec As cClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))

                  Dim bSkipStateCheck As Boolean = False
                  Dim bForceSubtotal As Boolean = False

                  ' When already on the payment screen, ProcessMediaFunction is told to skip its state
                  ' check.
                  If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                    bSkipStateCheck = True
                  End If

                  ' ProcessMediaFunction runs on a subtotalled transaction. bForceSubtotal records that
                  ' this call made the subtotal, so the failure path can undo it.
                  If objTrans.DoneSubTotal = False Then
                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, mainModule.gblOptions.cThisECR, objKeyEventArgs, bUnattended, , True)
                    bForceSubtotal = True
                  End If

                  Dim objSpecialMediaResult As cProcessMediaResult = Me.ProcessMediaFunction(objJournal, gblOptions.szAppPath, mainModule.gblOptions.cThisECR, objMedia1, dblValue, bSkipStateCheck, String.Empty, cKeyboardWedge.ReaderTypes.None, -1, False, objTrans, objSec, True, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, mainModule.gblOptions.cThisECR.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.eKeyboard, Nothing, String.Empty)
                  ' CopyIn moves the media result's code and texts into objReturn. The steps below
                  ' then decide on the combined outcome.
                  objSpecialMediaResult.CopyIn(objReturn)

                  If objReturn.iRetCode = EngineEnums.eNumRetCode.OK Then

                    ' The balance is committed only after ProcessMediaFunction returns OK, so a media line
                    ' that fails never deducts from the employee balance.
                    HandleEmployeeCashMedia_Commit(objResultEmp, objThisEcr, objCurrentClerk)

                    ' The commit can still fail after the media line was added. In that case the
                    ' call ends as ResultError with the commit's message, which also triggers the
                    ' subtotal undo below.
                    If objResultEmp.m_iRetCode = EngineEnums.eNumRetCode.OK Then

                      ' The media line is marked as employee media and carries the card, scheme
                      ' and reference from the balance check, so the payment can be traced back to
                      ' the employee account.
                      If objSpecialMediaResult.objMediaItem Is Nothing = False Then

                        objSpecialMediaResult.objMediaItem.EmployeeCardNoUsed = objResultEmp.m_szCardRedeemedOn
                        objSpecialMediaResult.objMediaItem.SchemeNoUsed = objResultEmp.m_lSchemeNoUsed
                        objSpecialMediaResult.objMediaItem.Reference = objResultEmp.m_szTransRef
                        objSpecialMediaResult.objMediaItem.EmployeeMedia = True

                      End If

                    Else
                      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                      objReturn.szText = objResultEmp.m_szText
                    End If

                  End If

                  ' Only a subtotal made by this call is removed. A subtotal that existed before
                  ' the key press is left in place.
                  If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    If bForceSubtotal = True Then
                      objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.General, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, mainModule.gblOptions.cThisECR, objSalesBroadcast, , objRearForm, objRearDisplay, objCCTVDevice)
                    End If
                  End If


                Else
                  objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                  objReturn.szText = objResultEmp.m_szText
                End If

              End If

            Else
              ' No text is set here, because the zero amount comes from an empty keypad or a
              ' cancelled entry.
              objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If

          Else
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("Media Type EmployeeCash Not Allowed")
          End If


        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          objReturn.szText = cUsrTxt.Txt("Media Not Found")
        End If


      Else
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = cUsrTxt.Txt("Media Not Allocated In Function")
      End If

    Else
      objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
      objReturn.szText = cUsrTxt.NoTransaction
    End If

    Return objReturn

  End Function


  ''' <summary>
  ''' Opens a preset track, such as a table or cover, using a preset fixed on the key or one the
  ''' clerk picks from the configured track presets.
  ''' </summary>
  Private Function PresetTrackPickup_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As PosLink.KEYRETURN_STRUCT

    Dim objReturn As PosLink.KEYRETURN_STRUCT = Nothing
    objReturn.szJournalText = String.Empty
    objReturn.szText = String.Empty

    ' The key's function record supplies the preset number. Zero or less means the clerk must
    ' choose.
    Dim objTypeDetail As New cPresetTrackPickup(objRec)

    Dim objPresetItem As cPresetItemsDetail.cPresetItemsDetailRec = Nothing

    Dim objPresetHead As New cPresetItemsDetail()

    If objTypeDetail.m_lPresetNo > 0 Then
      ' A fixed preset number is looked up among the cached track presets. If it is unknown, the
      ' call fails with an "Invalid Preset" message that includes the number.
      objPresetItem = objPresetHead.FindCache(cPresetItemsHead.eNumType.TrackPreset, objTypeDetail.m_lPresetNo)
      If objPresetItem Is Nothing = True Then
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = cUsrTxt.Txt("Invalid Preset #1", New String() {CStr(objTypeDetail.m_lPresetNo)})
      End If
    Else

      ' The cached track presets come back as a SortedList, so the list is shown in key order. An
      ' empty list is reported as "No Preset Tracks Configured".
      Dim colPresets As SortedList = objPresetHead.GetCacheArray(cPresetItemsHead.eNumType.TrackPreset)

      If colPresets.Count > 0 Then

        Dim objSelect As New PosLink.frmListSelection

        objSelect.Title = cUsrTxt.Txt("Select Track")

        For Each dictSel As DictionaryEntry In colPresets

          Dim objPresetItem1 As cPresetItemsDetail.cPresetItemsDetailRec = CType(dictSel.Value, cPresetItemsDetail.cPresetItemsDetailRec)

          Dim objItem As New RoundedListview.RoundedListViewItem
          ' The preset record is stored as the row's ItemData. The visible columns show its line
          ' number and its text.
          objItem.ItemData = objPresetItem1
          objItem.SetItem(1, 1, objPresetItem1.m_iLineNum)
          objItem.SetItem(2, 1, objPresetItem1.ItemText)
          objSelect.AddItem(objItem)

        Next

        objSelect.ShowDialog(m_ObjBaseForm)
        If objSelect.DialogResult = DialogResult.OK Then
          ' A confirmed selection with no item, or a cancelled list, ends as ResultError with no
          ' text. objPresetItem is then Nothing, so no track is opened.
          objPresetItem = objSelect.SelectedItem
          If objPresetItem Is Nothing Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
          End If
        Else
          objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

        objSelect.Dispose()
        objSelect = Nothing

      Else
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        objReturn.szText = cUsrTxt.Txt("No Preset Tracks Configured")
      End If

    End If

    ' objPresetItem is Nothing on every failure path above. That makes this check the single gate
    ' before any track is opened.
    If objPresetItem Is Nothing = False Then

      ' The preset's first integer value holds the track type and its second long value holds the
      ' track number.
      Dim eTrackType As cTransaction.eTrackType = objPresetItem.ItemValueInt1
      Dim lTrackNo As Long = objPresetItem.ItemValueLong2

      If lTrackNo > 0 Then
        ' Only Table and Cover presets with a number above zero open anything. Any other type, or
        ' a track number of zero, returns the struct as it was first set up, with no error.
        If eTrackType = cTransaction.eTrackType.Table Or eTrackType = cTransaction.eTrackType.Cover Then
          ' The table is opened directly on the caller's transaction reference. Its outcome is not
          ' copied into objReturn.
          OpenTable(objJournal, objTrans, eTrackType, True, lTrackNo, False, , , objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, , , , objRearDisplay, objSalesBroadcast, objCCTVDevice)
        End If
      End If

    End If

    Return objReturn


  End Function

#End Region

End Class
