' Hosts the engine's handlers for editing table plan and seating-area printer redirect records,
' opening a web page, reordering items, and splitting a bill by count, by item or by seat, plus
' helpers for the rear display, CCTV shutdown, dropping a table and printing several bills. Each
' function-key handler builds a KEYRETURN_STRUCT, with ResultOK or ResultError and message text,
' for its caller to act on. Sub-screens are built as forms held in m_objCurrentSplitBillForm and
' placed over the program panel. m_objCurrentSplitBill records which screen is active and the mode
' to return to, so the form must exist before ShowSplitBillScreen or ConstructFullScreenForm
' displays it.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposComms
Imports System
Imports System.Runtime.InteropServices
Imports EposWebComms
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Program Panel"
#End Region
#Region "Edit TablePlan Function"
    'This function loads the table plan record in order to edit it
    Private Function EditTablePlan_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        ' The result starts as success, so finding no table plan program or cancelling the
        ' selection still reports ResultOK and simply shows nothing.
        Dim objKeyReturn As New KEYRETURN_STRUCT
        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyReturn.szText = String.Empty

        ' The wait cursor covers the scan below, which may create one recordset object for each
        ' registered database type.
        m_ObjBaseForm.SafeShowWaitCursor(True)

        ' Try to find the Table Plan program
        m_objCurrentProgram.m_objCurrentProg = Nothing
        ' Each type in arrDataBaseTypes is tried until one exposes a non-linked program entry
        ' whose number is OP_TABLE_PLAN; that entry becomes the current program used by the
        ' selection dialog.
        For Each objType As Type In gblOptions.arrDataBaseTypes
            ' The inner Exit For only leaves the item loop, so this check stops the outer loop
            ' once a match has been stored.
            If m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then Exit For
            Dim objDB As cRecordset = Nothing
            Try
                ' A type that cannot be created or is not a cRecordset is skipped rather than
                ' aborting the search.
                objDB = DirectCast(Activator.CreateInstance(objType.UnderlyingSystemType), cRecordset)
            Catch ex As Exception
                objDB = Nothing
            End Try
            If objDB IsNot Nothing Then
                Dim objProgInfo As cCollection = objDB.ProgramInfo
                If objProgInfo IsNot Nothing Then
                    For Each objItem As cRecordset.cProgInfo In objProgInfo.Items
                        ' Linked entries are ignored, so only a program's own entry can be
                        ' matched.
                        If objItem.LinkedItem = False Then
                            If objItem.ProgramNo = cProgramItems.enumProgramOptions.OP_TABLE_PLAN Then
                                m_objCurrentProgram.m_objCurrentProg = objItem
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next

        m_ObjBaseForm.SafeShowWaitCursor(False)

        ' With a program found, the user picks which record (offset) to edit; Add and Delete are
        ' hidden so only existing records can be chosen.
        If m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then
            Dim objSelectProg As New frmSelectProgram(True, m_ObjBaseForm)
            Dim lOffset As Long = 0
            objSelectProg.SelectedProgram = m_objCurrentProgram.m_objCurrentProg
            objSelectProg.CurrentMode = frmSelectProgram.eMode.eSelectOffset
            objSelectProg.InitList()
            objSelectProg.CancelQuits = True
            objSelectProg.HideDeleteButton = True
            objSelectProg.HideAddNewButton = True
            ' The dialog closes itself after the configured dialog timeout, which leaves lOffset
            ' at 0 unless OK was returned.
            objSelectProg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            objSelectProg.ShowDialog(m_ObjBaseForm)
            If objSelectProg.DialogResult = DialogResult.OK Then
                lOffset = objSelectProg.SelectedOffset
            End If
            objSelectProg.Dispose()
            objSelectProg = Nothing

            ' An offset of 0 means the dialog was cancelled or timed out; the else branch then
            ' clears the current program so no stale selection remains.
            If lOffset > 0 Then
                m_objCurrentSplitBillForm = New frmTablePlanSetup
                ' TopLevel False lets the form be hosted as a child control of the program panel,
                ' sized to fill it from the top-left corner.
                m_objCurrentSplitBillForm.TopLevel = False
                m_objCurrentSplitBillForm.Top = 0
                m_objCurrentSplitBillForm.Left = 0
                m_objCurrentSplitBillForm.Size = m_objProgPanel.Size
                m_objCurrentProgram.m_lOffset = lOffset
                DirectCast(m_objCurrentSplitBillForm, frmTablePlanSetup).DELETEButtonVisible = False
                DirectCast(m_objCurrentSplitBillForm, frmTablePlanSetup).UserEditMode = True
                ' The return mode and offset are recorded only when the form is first added to the
                ' panel, so the caller can later restore the previous screen.
                If m_objProgPanel.Controls.Contains(m_objCurrentSplitBillForm) = False Then
                    m_objProgPanel.Controls.Add(m_objCurrentSplitBillForm)
                    ' Populate the current screen variable
                    m_objCurrentSplitBill.m_eReturnMode = CurrentMode
                    m_objCurrentSplitBill.m_eMode = EngineEnums.eContainterForm.eEditTablePlan
                    m_objCurrentSplitBill.m_lOffset = lOffset
                End If

                ' The record is loaded after the form is in the panel and before it is shown, so
                ' it opens already filled in for editing; the empty string is passed as the second
                ' argument.
                DirectCast(m_objCurrentSplitBillForm, frmTablePlanSetup).LoadRecord(lOffset, String.Empty)
                m_objCurrentSplitBillForm.Show()

                ' ShowSplitBillScreen switches the engine to the hosted sub-screen, using the
                ' current transaction.
                ShowSplitBillScreen(objTrans)
            Else
                ' Both the program and the offset are reset together so later code does not treat
                ' a cancelled selection as an open record.
                m_objCurrentProgram.m_objCurrentProg = Nothing
                m_objCurrentProgram.m_lOffset = 0
            End If

        End If
        Return objKeyReturn
    End Function

    ' Does Setting up Printer redirects from the seating area tab
    Private Function EditSeatingAreaPrinterRedirect_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        ' Follows the same search, select and host sequence as EditTablePlan_Function, but looks
        ' for OP_EDIT_REDIRECT and hosts the seating area printer assignment form.
        Dim objKeyReturn As New KEYRETURN_STRUCT
        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyReturn.szText = String.Empty

        m_ObjBaseForm.SafeShowWaitCursor(True)

        ' Try to find the Edit Redirect program
        m_objCurrentProgram.m_objCurrentProg = Nothing
        ' The first database type whose program info holds a non-linked OP_EDIT_REDIRECT entry
        ' wins; creation failures are swallowed and that type is skipped.
        For Each objType As Type In gblOptions.arrDataBaseTypes
            If m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then Exit For
            Dim objDB As cRecordset = Nothing
            Try
                objDB = DirectCast(Activator.CreateInstance(objType.UnderlyingSystemType), cRecordset)
            Catch ex As Exception
                objDB = Nothing
            End Try
            If objDB IsNot Nothing Then
                Dim objProgInfo As cCollection = objDB.ProgramInfo
                If objProgInfo IsNot Nothing Then
                    For Each objItem As cRecordset.cProgInfo In objProgInfo.Items
                        If objItem.LinkedItem = False Then
                            If objItem.ProgramNo = cProgramItems.enumProgramOptions.OP_EDIT_REDIRECT Then
                                m_objCurrentProgram.m_objCurrentProg = objItem
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next

        m_ObjBaseForm.SafeShowWaitCursor(False)

        If m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then
            Dim objSelectProg As New frmSelectProgram(True, m_ObjBaseForm)
            Dim lOffset As Long = 0
            objSelectProg.SelectedProgram = m_objCurrentProgram.m_objCurrentProg
            objSelectProg.CurrentMode = frmSelectProgram.eMode.eSelectOffset
            objSelectProg.InitList()
            objSelectProg.CancelQuits = True
            objSelectProg.HideDeleteButton = True
            objSelectProg.HideAddNewButton = True
            objSelectProg.ShowDialog(m_ObjBaseForm)
            If objSelectProg.DialogResult = DialogResult.OK Then
                lOffset = objSelectProg.SelectedOffset
            End If
            objSelectProg.Dispose()
            objSelectProg = Nothing

            ' A positive offset is the chosen redirect record; the form is embedded non-top-level
            ' and sized to the program panel.
            If lOffset > 0 Then
                m_objCurrentSplitBillForm = New frmSeatingAreasPrinterAssignment
                m_objCurrentSplitBillForm.TopLevel = False
                m_objCurrentSplitBillForm.Top = 0
                m_objCurrentSplitBillForm.Left = 0
                m_objCurrentSplitBillForm.Size = m_objProgPanel.Size
                m_objCurrentProgram.m_lOffset = lOffset
                DirectCast(m_objCurrentSplitBillForm, frmSeatingAreasPrinterAssignment).DELETEButtonVisible = False
                If m_objProgPanel.Controls.Contains(m_objCurrentSplitBillForm) = False Then
                    m_objProgPanel.Controls.Add(m_objCurrentSplitBillForm)
                    ' Populate the current screen variable
                    m_objCurrentSplitBill.m_eReturnMode = CurrentMode
                    m_objCurrentSplitBill.m_eMode = EngineEnums.eContainterForm.eEditSeatingAreaPrinterRedirect
                    m_objCurrentSplitBill.m_lOffset = lOffset
                End If

                ' The record is loaded before Show so the assignment screen opens populated; the
                ' mode eEditSeatingAreaPrinterRedirect tells the engine which screen it is
                ' returning from.
                DirectCast(m_objCurrentSplitBillForm, frmSeatingAreasPrinterAssignment).LoadRecord(lOffset, String.Empty)
                m_objCurrentSplitBillForm.Show()

                ShowSplitBillScreen(objTrans)
            Else
                m_objCurrentProgram.m_objCurrentProg = Nothing
                m_objCurrentProgram.m_lOffset = 0
            End If

        End If
        Return objKeyReturn
    End Function

#End Region

#Region "WebBrowser Function"
    Private Function WebBrowser_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        Dim objKeyReturn As New KEYRETURN_STRUCT
        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyReturn.szText = String.Empty

        ' The key's function record supplies the URL template, the on-screen keyboard flag and the
        ' keyboard type.
        Dim objWebBrowserFlag As New cWebBrowser(objRec)
        Dim szWebPageToGoTo As String = objWebBrowserFlag.m_szURL

        ' A missing clerk or a clerk ID of 0 or less puts 0 into the {CLERKID} placeholder.
        Dim lClerkId As Long = 0
        If objCurrentClerk IsNot Nothing Then
            If objCurrentClerk.ClerkID > 0 Then
                lClerkId = objCurrentClerk.ClerkID
            End If
        End If

        ' Years after 2000 become two digits, so 2024 becomes 24.
        Dim nYear As Integer = gblOptions.cThisECR.BusinessDate.Year
        If nYear > 2000 Then
            nYear -= 2000
        End If
        ' The business date is formatted as DDMMYY with zero padding, so 5 March 2024 gives
        ' "050324".
        Dim szBusDate As String = gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0"c) & _
        gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0"c) & nYear.ToString.PadLeft(2, "0"c)

        ' Each placeholder is replaced wherever it appears; a URL without placeholders passes
        ' through unchanged.
        szWebPageToGoTo = szWebPageToGoTo.Replace("{COMPANYCODE}", cGlobalOptions.GetOption.CompanyCode)
        szWebPageToGoTo = szWebPageToGoTo.Replace("{LOCATIONCODE}", cGlobalOptions.GetOption.LocationCode)
        szWebPageToGoTo = szWebPageToGoTo.Replace("{CLERKID}", CStr(lClerkId))
        szWebPageToGoTo = szWebPageToGoTo.Replace("{BUSDATE}", szBusDate)
        Try
            ' The browser form receives both the raw template and the expanded URL; any exception
            ' while building or showing it is turned into an error result instead of escaping the
            ' key handler.
            ConstructFullScreenForm(objKeyReturn, EngineEnums.eContainterForm.eWebBrowse, New frmWebBrowse(objWebBrowserFlag.GetFlag(cWebBrowser.Flags.SHOW_SOFTKEYBOARD), objWebBrowserFlag.m_szURL, objWebBrowserFlag.m_eOSKType, szWebPageToGoTo), objTrans)
        Catch ex As Exception
            ' The exception text is returned so the caller can show it.
            objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyReturn.szText = "Critical Error: " + ex.Message
        End Try
        Return objKeyReturn
    End Function
#End Region


#Region "ReOrder"
    Private Sub Reorder(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal lMajorGroup As Long, ByVal bSelectItems As Boolean, ByVal bFromMacro As Boolean, ByVal bAutoReorder As Boolean, ByVal lPrimaryGroup As Long, ByRef objCurrentclerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bLastItemOnly As Boolean, ByVal bWholeOrder As Boolean)
        ' The reorder form is given the journal, group filters and the mode flags, and is stored
        ' as the current sub-form before any display path is chosen.
        m_objCurrentSplitBillForm = New frmReOrder(objTrans, lMajorGroup, objJournal, bSelectItems, bAutoReorder, lPrimaryGroup, bLastItemOnly, bWholeOrder)
        m_objCurrentSplitBillForm.Top = 0
        m_objCurrentSplitBillForm.Left = 0
        m_objCurrentSplitBillForm.Size = m_objProgPanel.Size
        ' Populate the current screen variable
        m_objCurrentSplitBill.m_eReturnMode = CurrentMode
        m_objCurrentSplitBill.m_eMode = EngineEnums.eContainterForm.eReOrderItems
        ' Auto-reorder never shows the form: it is marked OK and the close handler runs at once,
        ' as if the user had confirmed.
        If bAutoReorder = True Then
            DirectCast(m_objCurrentSplitBillForm, frmReOrder).DialogResult = DialogResult.OK
            SplitBillFormClosed(False, objCurrentclerk, objKeyEventArgs)
        Else

            ' The default is an embedded child form; the macro path below switches it back to a
            ' top-level modal window.
            m_objCurrentSplitBillForm.TopLevel = False

            If bFromMacro = True Then
                ' When run from a macro the form is shown modally, aligned with the top of the
                ' program panel, so the macro waits until the user closes it.
                m_objCurrentSplitBillForm.TopLevel = True
                m_objCurrentSplitBillForm.Top = m_objProgPanel.Top
                m_objCurrentSplitBillForm.ShowDialog()

                ' After a modal show the form is disposed here and the field cleared, because the
                ' embedded close path is not used for it.
                If m_objCurrentSplitBillForm Is Nothing = False Then
                    m_objCurrentSplitBillForm.Dispose()
                    m_objCurrentSplitBillForm = Nothing
                End If
            Else
                ' The embedded path adds the form to the panel once and switches to the
                ' sub-screen, with the wait cursor showing while it loads.
                m_ObjBaseForm.SafeShowWaitCursor(True)
                If m_objProgPanel.Controls.Contains(m_objCurrentSplitBillForm) = False Then
                    m_objProgPanel.Controls.Add(m_objCurrentSplitBillForm)
                End If
                m_objCurrentSplitBillForm.Show()
                ShowSplitBillScreen(objTrans)
                m_ObjBaseForm.SafeShowWaitCursor(False)
            End If
        End If

    End Sub
#End Region
#Region "Function To Split Bill"
    Private Function SplitBill(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim objKeyReturn As New KEYRETURN_STRUCT
        Dim objTracking As New cTracking
        If objCurrentClerk IsNot Nothing Then
            m_ObjBaseForm.SafeShowWaitCursor(True)
            ' Fetches the clerk's own tracked transaction by clerk ID, passing training and
            ' engineer status, so items can be moved between the current bill and that clerk
            ' track.
            Dim objClerkTrack As cTransaction = objTracking.GetTrack(Nothing, True, cTransaction.eTrackType.eClerk, objCurrentClerk.ClerkID, True, False, objCurrentClerk.TrainingClerk, Nothing, Nothing, -1, Nothing, String.Empty, String.Empty, True, False, objCurrentClerk.EngineerClerk, Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "SplitBill", GetCurrentSession, gblOptions.szAppPath).m_objTrans
            ' The tracking connection is closed straight after the fetch, before any form is
            ' shown.
            objTracking.Disconnect()
            m_ObjBaseForm.SafeShowWaitCursor(False)
            ' Without a clerk track the split screen cannot open, so an error is returned instead.
            If objClerkTrack IsNot Nothing Then
                ConstructFullScreenForm(objKeyReturn, EngineEnums.eContainterForm.eSplitBill, New frmSplitBill(objTrans, objClerkTrack, objJournal), objTrans)
            Else
                objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyReturn.szText = cUsrTxt.Txt("Cannot Get Clerk Track")
            End If
        Else
            objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyReturn.szText = cUsrTxt.Txt("No Clerk")
        End If

        Return objKeyReturn
    End Function

    Private Function AdvanceSplitBill(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objSplitBillFlags As cSplitBill) As KEYRETURN_STRUCT

        Dim iNumBills As Integer = 0
        Dim nDialogResult As DialogResult
        Dim bForceSeatSplit As Boolean = False
        Dim objReturn As New KEYRETURN_STRUCT

        ' Fewer than two transactions means the bill has not been split yet, so the number of
        ' bills must be worked out; otherwise the existing open transaction count is used.
        If objTrans.TransactionCount < 2 Then
            ' A bill holding a redeemed 5Loyalty customer reward cannot be split
            Dim p5LInt As New cInterfaces
            Dim obj5l As cInterfaces.c5LoyaltyInterface
            obj5l = DirectCast(p5LInt.GetInterFace(cInterfaces.eInterfaceType.e5Loyalty, gblOptions.szAppPath), cInterfaces.c5LoyaltyInterface)

            ' The reward check runs only when the loyalty interface can search for customers; any
            ' uncorrected reward line with a card number blocks the split.
            If obj5l.Flag1(cInterfaces.c5LoyaltyInterface.eNumFlags1.CanSearchForCustomer) = True Then
                Dim PropItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.e5LoyaltyRewardProposition)
                If PropItems.Count > 0 Then
                    For Each objTransItem As cTransItem In PropItems
                        ' One reward line with a card number is enough to stop the split at once.
                        If objTransItem.CardNoUsed.Length > 0 Then
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Cannot Split Bill With 5Loyalty Customer")
                            Return objReturn
                        End If
                    Next
                End If
            End If

            ' Seat assignments can settle the bill count without asking; for example 3 bills from
            ' seats gives iNumBills 4 and forces a seat split.
            iNumBills = objTrans.BillsFromSeats

            ' A non-zero seat bill count is raised by one and marks the split as seat-based, which
            ' also skips the prompt below.
            If iNumBills > 0 Then
                'set to one extra larger, there is not nessesary to split a bill into one only
                iNumBills += 1

                bForceSeatSplit = True
            End If

            ' The count is asked for only when seats gave none; the loop repeats until the user
            ' enters an allowed value or cancels.
            If iNumBills <= 1 Then
                Dim bAskAgain As Boolean = True
                Do While bAskAgain = True
                    Dim objEntryScreen As New frmEntry(cUsrTxt.Txt("Enter Number Of Bills"), cMagCardConfig.eNumCardTypes.eNone, 2, False, False, String.Empty)
                    objEntryScreen.TopMost = True
                    objEntryScreen.ShowDialog(m_ObjBaseForm)
                    nDialogResult = objEntryScreen.DialogResult
                    If nDialogResult = DialogResult.OK Then
                        ' An entry that converts to 0 is treated as a cancel, ending the loop with
                        ' an error and empty text.
                        iNumBills = StringToInt(objEntryScreen.ReturnString)
                        If iNumBills = 0 Then
                            nDialogResult = DialogResult.Cancel
                        End If
                    End If
                    objEntryScreen.Dispose()
                    objEntryScreen = Nothing
                    ' Cancel ends the loop with ResultError and no text, so the caller shows no
                    ' message.
                    If nDialogResult = DialogResult.Cancel Then
                        bAskAgain = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = String.Empty
                    Else
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        objReturn.szText = String.Empty
                        Dim iMaxBills As Integer = objSplitBillFlags.m_iMaxBills
                        ' A configured maximum below 1 means a default of 20 bills.
                        If iMaxBills < 1 Then iMaxBills = 20
                        ' Too many bills shows a message and resets the count, then the loop asks
                        ' again; for example 25 with the default maximum of 20 is refused.
                        If iNumBills > iMaxBills Then
                            iNumBills = 0
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Max Bills") & " " & iMaxBills
                            SafeShowMsgBox("Error", cUsrTxt.Txt("Max Bills") & " " & iMaxBills, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        Else
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                            objReturn.szText = String.Empty
                            bAskAgain = False
                        End If
                    End If
                Loop
            End If

            ' Exactly one bill is accepted by the loop but rejected here, since splitting into one
            ' bill makes no sense.
            If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso iNumBills <= 1 Then
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("Number Of Bills Must Be More Than 1")
            End If
        Else
            ' For a bill already split, the open transaction count sets how many bills the screen
            ' shows.
            iNumBills = objTrans.OpenTransactionCount
        End If

        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' Button height is the screen width divided by the total column count; for example
            ' width 1024 with 5 keyboard and 8 function columns gives 1024 / 16 = 64.
            Dim iButHeight As Integer = CInt((gblOptions.ScreenRect.Width / (3 + cGlobalFlags.KeyboardCols + cGlobalFlags.FunctionCols)))
            Dim canTransfer As Boolean = objSplitBillFlags.GetFlag(cSplitBill.Flags.TransferSplitInternet)
            ' Transfers are always enabled when a fiscal engine exists, whatever the
            ' TransferSplitInternet flag says.
            If m_objFiscalEngine IsNot Nothing Then
                canTransfer = True
            End If
            ConstructFullScreenForm(objReturn, EngineEnums.eContainterForm.eSplitBillAdvanced, New frmSplitBillByItem(objTrans, objJournal, iNumBills, bForceSeatSplit, canTransfer, InterNetOK, iButHeight, GetCurrentSession), objTrans)

        End If


        Return objReturn
    End Function

    Private Function SplitBillBySeat(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objSplitBillFlags As cSplitBill, ByVal objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT

        Dim iNumSeats As Integer = 0
        Dim nDialogResult As DialogResult
        Dim objReturn As New KEYRETURN_STRUCT

        ' Seats are asked for only when the transaction has none; otherwise the existing seat
        ' count is used as it stands.
        If objTrans.Seats.Count = 0 Then

            Dim p5LInt As New cInterfaces
            Dim obj5l As cInterfaces.c5LoyaltyInterface
            obj5l = DirectCast(p5LInt.GetInterFace(cInterfaces.eInterfaceType.e5Loyalty, gblOptions.szAppPath), cInterfaces.c5LoyaltyInterface)

            If obj5l.Flag1(cInterfaces.c5LoyaltyInterface.eNumFlags1.CanSearchForCustomer) = True Then
                Dim PropItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.e5LoyaltyRewardProposition)
                If PropItems.Count > 0 Then
                    For Each objTransItem As cTransItem In PropItems
                        If objTransItem.CardNoUsed.Length > 0 Then
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Cannot Split Bill With 5Loyalty Customer")
                            Return objReturn
                        End If
                    Next
                End If
            End If

            ' iNumSeats is still 0 here, so the prompt always runs in this branch; the same
            ' cancel, zero and maximum rules apply as for bill counts, with the bill maximum also
            ' capping seats.
            If iNumSeats <= 1 Then
                Dim bAskAgain As Boolean = True
                Do While bAskAgain = True
                    Dim objEntryScreen As New frmEntry(cUsrTxt.Txt("Enter Number Of Seats"), cMagCardConfig.eNumCardTypes.eNone, 2, False, False, String.Empty)
                    objEntryScreen.TopMost = True
                    objEntryScreen.ShowDialog(m_ObjBaseForm)
                    nDialogResult = objEntryScreen.DialogResult
                    If nDialogResult = DialogResult.OK Then
                        iNumSeats = StringToInt(objEntryScreen.ReturnString)
                        If iNumSeats = 0 Then
                            nDialogResult = DialogResult.Cancel
                        End If
                    End If
                    objEntryScreen.Dispose()
                    objEntryScreen = Nothing
                    If nDialogResult = DialogResult.Cancel Then
                        bAskAgain = False
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objReturn.szText = String.Empty
                    Else
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        objReturn.szText = String.Empty
                        Dim iMaxBills As Integer = objSplitBillFlags.m_iMaxBills
                        If iMaxBills < 1 Then
                            iMaxBills = 20
                        End If
                        If iNumSeats > iMaxBills Then
                            iNumSeats = 0
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Max Seats") & " " & iMaxBills
                            SafeShowMsgBox("Error", cUsrTxt.Txt("Max Seats") & " " & iMaxBills, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        Else
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                            objReturn.szText = String.Empty
                            bAskAgain = False
                        End If
                    End If
                Loop
            End If

            ' Entering a single seat passes the loop but is rejected here, as a one-seat split
            ' does nothing.
            If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso iNumSeats <= 1 Then
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("Number Of Seats Must Be More Than 1")
            End If
        Else
            ' Existing seats give the count, for example 4 seats opens the screen with 4 columns.
            iNumSeats = objTrans.Seats.Count
        End If

        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            ' Uses the same width-based button height as the advanced split, then builds the seat
            ' split form with the clerk passed in.
            Dim iButHeight As Integer = CInt((gblOptions.ScreenRect.Width / (3 + cGlobalFlags.KeyboardCols + cGlobalFlags.FunctionCols)))
            ConstructFullScreenForm(objReturn, EngineEnums.eContainterForm.eSplitBillBySeat, New frmSplitBillBySeat(objTrans, objJournal, iNumSeats, InterNetOK, iButHeight, GetCurrentSession, objCurrentClerk), objTrans)

        End If

        Return objReturn
    End Function

#End Region

#Region "Add To Rear Display"
    Private Sub AddDisplayLines(ByVal szLine1 As String, ByVal szLine2 As String, ByRef objRearDisplay As cRearDisplay)
        ' The two lines go to a rear display device and also to the rear screen form when either
        ' exists; each is optional and handled on its own.
        If objRearDisplay IsNot Nothing Then
            Dim objLines As New cRearDisplayLines
            objLines.AddLine1WithValue(szLine1, String.Empty, 0, 0, False, False)
            objLines.AddLine2WithValue(szLine2, String.Empty, 0, 0, False, False)
            objRearDisplay.AddDisplayLines(objLines)
        End If
        ' The rear screen form shows them as journal lines.
        If m_objRearForm IsNot Nothing Then
            m_objRearForm.AddLine1WithValue(szLine1, String.Empty, 0, 0, False, CustomControl.frmRearScreen.eLineType.eJournalLine)
            m_objRearForm.AddLine2WithValue(szLine2, String.Empty, 0, 0, False, CustomControl.frmRearScreen.eLineType.eJournalLine)
        End If
    End Sub
#End Region

#Region "Close CCTV Function"
    Private Sub CloseCCTV()
        ' The port is closed before disposal, and the global is cleared so later calls do nothing.
        If gblOptions.objCCTVDevice IsNot Nothing Then
            gblOptions.objCCTVDevice.ClosePort()
            gblOptions.objCCTVDevice.Dispose()
            gblOptions.objCCTVDevice = Nothing
        End If
    End Sub
#End Region

#Region "Drop Table"
    Public Sub DropTable(ByVal szTableToDrop As String)
        Dim szError As String = String.Empty
        ' Button 2 (Cancel) is the default, and only an explicit choice of button 1 runs the drop.
        If SafeShowMsgBox(cUsrTxt.Txt("Drop Table"), cUsrTxt.Txt("Drop") & " " & szTableToDrop & " " & cUsrTxt.Txt("Table") & " ?", 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
            Dim objRec As New cRecordset
            ' A failed statement fills szError from the recordset's last error, so the message
            ' that follows shows the database's own reason.
            If objRec.Execute("DROP TABLE " & szTableToDrop, True) = False Then
                szError = objRec.GetLastError.Description
            End If
            Dim szMsg As String = String.Empty
            ' Any error text means failure; otherwise success is reported.
            If szError.Length > 0 Then
                szMsg = cUsrTxt.Txt("Failed To Drop Table") & vbNewLine & szError
            Else
                szMsg = cUsrTxt.Txt("Table Dropped OK")
            End If
            SafeShowMsgBox(String.Empty, szMsg, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If
    End Sub
#End Region

#Region "Function For Dutch To Send A Bill Or Bills"
    Private Function DutchPrintBill(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal bLogOff As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        If objTrans Is Nothing Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        Else
            ' The table plan timer is paused during the prompt and printing and restored
            ' afterwards to its previous state, not simply turned on.
            Dim bTablePlanEnableTimer As Boolean = m_objTablePlan.EnableTimer
            m_objTablePlan.EnableTimer = False
            Dim objEntryScreen As New frmEntry(cUsrTxt.Txt("Enter Number Of Bills"), cMagCardConfig.eNumCardTypes.eNone, 2, False, False, String.Empty)
            objEntryScreen.ShowDialog(m_ObjBaseForm)
            Dim iNumBills As Integer = 0
            ' The entry text is converted to a number; a result of 0 or less prints nothing.
            iNumBills = StringToInt(objEntryScreen.ReturnString)
            objEntryScreen.Dispose()
            objEntryScreen = Nothing
            ' Printing runs only for a positive bill count; the count goes straight to PrintBill
            ' as the number of bills.
            If iNumBills > 0 Then
                ' When printing changes the transaction, the tracked copy is updated so the stored
                ' track matches what was printed.
                If cPrinting.PrintBill(objJournal, objTrans, iNumBills, False, objCurrentClerk, False, cPrinting.eStubPrintOptions.eNone, True, gblOptions.cThisECR.ReceiptPrinter, objKeyEventArgs.SecurityClerkOverride, objRearForm, bUnattended, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, False).TransactionAdjusted Then
                    Dim objTrack As New cTracking
                    objTrack.UpdateTrackInfo(objJournal, objTrans, objCurrentClerk, True, False, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath, "cEposEngine.DutchPrintBill", cLog.eLogType.eTrackInfo)
                    objTrack.Disconnect()
                End If
                ' The automatic log-off happens only in attended mode and only when bLogOff is
                ' set, and uses the log-off type eDutchLogOff.
                If bUnattended = False Then
                    If bLogOff = True Then
                        LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eDutchLogOff, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "DutchPrintBill", objThisEcr, False)
                    End If
                End If
            End If
            ' Restores the timer state saved before the prompt, including when no bills were
            ' printed.
            m_objTablePlan.EnableTimer = bTablePlanEnableTimer
        End If
        Return objReturn
    End Function
#End Region


End Class
