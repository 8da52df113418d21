' A popup that loads one PLU's stock figures for a business date on a background thread, shows
' them on six keypad buttons, and lets the user record stock adjustments and wastage. The
' constructor reads the PLU record, sets up the UI and starts GetStockProc, which fills the labels
' and keys and then reveals the action buttons. Each confirmed adjustment or wastage updates the
' in-memory stock record, recomputes the balance and appends an entry to m_objData. On OK the
' gathered entries are sent on another thread through cTracking, the first returned balance is
' kept in m_objNewBalance, and the form closes. Callers can then read WastageRecords. Once a send
' starts, m_bSending blocks further edits and sends.
Imports CustomControl
Imports EposDatabase
Imports System.Threading
Imports EposComms

Public Class frmSetPluStockQtyAdvanced
    Inherits PosLink.frmPopupBase

    Private m_lPLUNo As Long
    Private m_eType As cPluStockRec.eNumCountDownType
    Private m_lOffsetType As Long
    Private m_dtBusDate As Date
    Private m_iShelfLife As Integer
    Private m_szPLUDescription As String = ""
    ''' <summary>
    ''' Stays Nothing until GetStockProc assigns it. The keypad and the adjust and waste buttons
    ''' that read it are shown only after a successful load.
    ''' </summary>
    Private m_objPLUStockRec As cTCPClient2.cGetAdvancedPLUStockQtyResult
    ''' <summary>
    ''' Collects every confirmed adjustment and wastage entry for this visit. Its HasData decides
    ''' whether OK sends anything at all.
    ''' </summary>
    Private m_objData As New cTCPClient2.cSetAdvancedPLUStockQtyData
    ''' <summary>
    ''' Set when the send thread starts and not cleared in this class, so after OK every later OK,
    ''' adjustment or waste request is ignored.
    ''' </summary>
    Private m_bSending As Boolean = False

    ''' <summary>
    ''' Read by the caller after the form closes. It stays Nothing unless the send returned at least
    ''' one element.
    ''' </summary>
    Public m_objNewBalance As cPluStockQtyBalance.cEngine.cBalanceRec

    ''' <summary>
    ''' Keypad button numbers for the six figures. KeyPadControl1_OnButton also uses them to route
    ''' presses, and SetButtonText uses them to refresh single values.
    ''' </summary>
    Private Const PrevStock_Key As Integer = 1
    Private Const Total_Produced_Key As Integer = 2
    Private Const Adjustments_Key As Integer = 3
    Private Const Sold_Key As Integer = 4
    Private Const Wasted_Key As Integer = 5
    Private Const TotalInStock_Key As Integer = 6

    ''' <summary>
    ''' Returns only the recorded Wasted entries with a non-zero quantity, in the order they were
    ''' added. Returns an empty list when nothing was recorded.
    ''' </summary>
    Public Function WastageRecords() As ArrayList
        Dim objResult As New ArrayList

        If m_objData.m_arrItems IsNot Nothing Then
            For Each objItem As cTCPClient2.cSetAdvancedPLUStockQtyData.cAdvancePLUStockItem In m_objData.m_arrItems
                If objItem.m_eType = cTCPClient2.cSetAdvancedPLUStockQtyData.ePLUItemType.Wasted AndAlso objItem.m_dQty <> 0.0 Then
                    objResult.Add(objItem)
                End If
            Next
        End If

        Return objResult
    End Function

    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' Stops a second OK press from starting another send while the first is running.
        If m_bSending Then Return

        ' With nothing recorded, the form closes with OK straight away and never contacts the
        ' server.
        If m_objData.HasData Then
            m_bSending = True
            Dim objThread As New Thread(AddressOf SendStockDataProc)
            objThread.Start()
        Else
            CloseForm(DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so controls are changed through the Safe helpers. The form closes
    ''' with OK whether or not a balance came back.
    ''' </summary>
    Private Sub SendStockDataProc()
        SafeSetControlVisible(KeyPadControl1, False)
        Prompt = "Sending Data Please Wait.."

        Dim Tracking As New cTracking
        Dim arr As New ArrayList

        arr = Tracking.SetAdvancedPLUStockQty(m_objData, gblOptions.objCurrentClerk, gblOptions.cThisECR, False, gblOptions.szAppPath)

        If arr IsNot Nothing Then
            If arr.Count >= 1 Then
                ' Only the first element is used, and it is cast to a balance record.
                m_objNewBalance = CType(arr(0), cPluStockQtyBalance.cEngine.cBalanceRec)
            End If
        End If

        ' The connection is closed before the form is, so the caller never gets control while the
        ' connection is still open.
        Tracking.Disconnect()
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Started from the constructor on a worker thread. On success it makes the keypad, the action
    ''' buttons and OK visible. On failure it shows the error text and offers only OK.
    ''' </summary>
    Private Sub GetStockProc()
        Prompt = "Loading Data Please Wait.."

        Dim Tracking As New cTracking
        m_objPLUStockRec = Tracking.GetAdvancedPLUStockQty(m_lPLUNo, m_dtBusDate, gblOptions.objCurrentClerk, gblOptions.cThisECR, False, gblOptions.szAppPath)

        If m_objPLUStockRec.m_bError = False Then
            ' A last production date in or before the year 2000 is treated as no production
            ' recorded, so all three labels are blanked.
            If m_objPLUStockRec.m_dtLastProductionDate.Year > 2000 Then
                SafeSetControlText(lblQty, CStr(m_objPLUStockRec.m_dLastProductionQty))
                SafeSetControlText(lblProduced, cUtilities.FormatDateTime(m_objPLUStockRec.m_dtLastProductionDate))

                If m_iShelfLife > 0 Then
                    If m_objPLUStockRec.m_dtLastProductionDate.Year > 2000 Then
                        ' Shelf life is counted in minutes. For example, production at 10:00 with
                        ' a shelf life of 90 gives an expiry of 11:30.
                        Dim dtExpiry As Date = m_objPLUStockRec.m_dtLastProductionDate.AddMinutes(m_iShelfLife)
                        SafeSetControlText(lblExpiry, cUtilities.FormatDateTime(dtExpiry))
                    Else
                        SafeSetControlText(lblExpiry, "")
                    End If
                Else
                    SafeSetControlText(lblExpiry, "")
                End If
            Else
                SafeSetControlText(lblQty, "")
                SafeSetControlText(lblProduced, "")
                SafeSetControlText(lblExpiry, "")
            End If

            ' Each key gets its current value as the button text and a caption in the top-left
            ' corner.
            KeyPadControl1.InitKey(PrevStock_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.m_dPrevBalance), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 1).TopLeftText = "Carried Over"
            KeyPadControl1.InitKey(Total_Produced_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.m_dQuantityMade), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 2).TopLeftText = "Produced Today"
            KeyPadControl1.InitKey(Adjustments_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.m_dTotalAdjustments), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 3).TopLeftText = "Adjustments"
            KeyPadControl1.InitKey(Sold_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.m_dTotalSold), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 4).TopLeftText = "Sold"
            KeyPadControl1.InitKey(Wasted_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.m_dTotalWasted), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 5).TopLeftText = "Wasted"
            KeyPadControl1.InitKey(TotalInStock_Key, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Normal, CStr(m_objPLUStockRec.TotalBalance), Nothing, Theme.ImagePosition.Center, False, 1, String.Empty, Nothing, 6).TopLeftText = "Total In Stock"

            SafeSetControlVisible(KeyPadControl1, True)
            SafeSetControlVisible(btnAdjust, True)
            SafeSetControlVisible(btnWaste, True)
            WantExitButton = True
            WantOKButton = True
        Else
            ' The exit button is hidden here, so the user can only dismiss the error with OK. With
            ' m_objData empty, OK just closes the form.
            Prompt = m_objPLUStockRec.m_szError
            WantExitButton = False
            WantOKButton = True
        End If

        Tracking.Disconnect()
    End Sub

    ''' <summary>
    ''' The PLU number, description and shelf life are read before InitializeComponent. The label,
    ''' keypad and thread setup that follow need the controls to exist.
    ''' </summary>
    Public Sub New(ByVal dbPlu As cPlu, _
     ByVal dtBusDate As Date, _
     ByVal eType As cPluStockRec.eNumCountDownType, _
     ByVal lOffset As Long)
        m_eType = eType
        m_lOffsetType = lOffset
        m_lPLUNo = dbPlu.GetLongValue("PluNo")
        m_dtBusDate = dtBusDate

        m_szPLUDescription = dbPlu.StringValue("Description")
        m_iShelfLife = dbPlu.IntValue("ShelfLife")

        InitializeComponent()

        ' The shelf-life caption appears only for a positive shelf life. Otherwise it is hidden.
        If m_iShelfLife > 0 Then
            SafeSetControlText(lblExPireTitle, "Shelf Life: " & m_iShelfLife & " (min)")
        Else
            SafeSetControlVisible(lblExPireTitle, False)
        End If

        ' These placeholder values show until GetStockProc overwrites or blanks them.
        SafeSetControlText(lblQty, "0")
        SafeSetControlText(lblProduced, "0")
        SafeSetControlText(lblExpiry, "0")

        SafeSetControlVisible(btnAdjust, False)
        SafeSetControlVisible(btnWaste, False)

        ' OK stays hidden until loading finishes, so nothing can be sent before the stock record
        ' exists.
        WantOKButton = False


        Title = cUsrTxt.Txt("Plu Stock For") & ": " & m_szPLUDescription
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Dim eTheme As fsButton.Themes
        Dim bDisableBeep As Boolean

        ' A per-ECR theme is used only when that ECR's flag asks for it. When there is no ECR, the
        ' default theme is used and the key click stays enabled, because bDisableBeep keeps its
        ' default of False.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.PerEcrButtonTheme) Then
                eTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                eTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bDisableBeep = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableKeyPadClick)
        Else
            eTheme = cGlobalOptions.GetOption.DefaultTheme
        End If


        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyPadControl1.BeepDisabled = bDisableBeep
        KeyPadControl1.FontSize = 20
        KeyPadControl1.ButtonTheme = eTheme
        KeyPadControl1.Keygap = 25
        KeyPadControl1.Visible = False

        ' The load starts only after all controls are configured, because GetStockProc writes to
        ' them from its own thread.
        Dim objThread As New Thread(AddressOf GetStockProc)
        objThread.Start()
    End Sub

    Private Sub KeyPadControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyPadControl1.Click

    End Sub

    ''' <summary>
    ''' Resolves a reason code for eType. With no cached codes it returns Nothing and leaves bCancel
    ''' False, so the caller goes on without a reason. With exactly one code, that code is picked
    ''' with no dialog. With several, a picker is shown, and bCancel is set only if the picker is
    ''' not closed with OK.
    ''' </summary>
    Private Overloads Function InitReasons(ByRef bCancel As Boolean, _
           ByVal eType As cReasonCodes.eReasonCodes) As cReasonCodesRec
        Dim dbReason As cReasonCodes
        Dim objReasonCache As SortedList
        Dim reasonRec As cReasonCodesRec = Nothing

        dbReason = New cReasonCodes
        bCancel = False

        objReasonCache = dbReason.GetCacheArray(eType)

        If objReasonCache IsNot Nothing Then

            If objReasonCache.Count > 0 Then
                If objReasonCache.Count = 1 Then
                    reasonRec = CType(objReasonCache.GetByIndex(0), cReasonCodesRec)
                Else
                    Dim frm As New frmSelectReasonCode
                    Dim lvItem As RoundedListview.RoundedListViewItem = Nothing

                    frm.InitList(objReasonCache, cUsrTxt.Txt("Select Reason"))

                    frm.ShowDialog(Me)

                    If frm.DialogResult = DialogResult.OK Then
                        lvItem = frm.SelectedItem
                        If lvItem IsNot Nothing Then reasonRec = dbReason.FindCache(eType, lvItem.LongItemData)
                    Else
                        bCancel = True
                    End If
                    frm.Dispose()
                    frm = Nothing

                End If
            End If
        End If

        Return reasonRec
    End Function

    ''' <summary>
    ''' Only the Adjustments and Wasted keys act. Presses on the other four keys are ignored.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton

        Select Case e.ButtonNo
            Case Adjustments_Key
                DoAdjustmentProc()
            Case Wasted_Key
                DoWasteProc()
        End Select

    End Sub

    ''' <summary>
    ''' Balance = (made + adjustments) - (sold + wasted). For example, 20 made, 3 adjusted, 12 sold
    ''' and 2 wasted gives 9. The key then shows TotalBalance rather than this field directly.
    ''' </summary>
    Private Sub UpdateBalance()
        m_objPLUStockRec.m_dBalance = (m_objPLUStockRec.m_dQuantityMade + m_objPLUStockRec.m_dTotalAdjustments) - (m_objPLUStockRec.m_dTotalSold + m_objPLUStockRec.m_dTotalWasted)
        KeyPadControl1.SetButtonText(TotalInStock_Key, 1, CStr(m_objPLUStockRec.TotalBalance))
    End Sub

    Private Sub DoAdjustmentProc()
        If m_bSending Then Exit Sub

        Dim bCancel As Boolean = False
        Dim lReason As Long
        Dim reasonRec As cReasonCodesRec

        ' The reason is chosen before any quantity is entered. Cancelling the picker abandons the
        ' whole adjustment.
        reasonRec = InitReasons(bCancel, cReasonCodes.eReasonCodes.StockAdjust)

        If Not bCancel Then
            If reasonRec IsNot Nothing Then lReason = reasonRec.m_lCodeNo

            ' The lower limit is the negative of the current total, so a negative adjustment
            ' cannot take stock below zero. For example, a total of 7 gives a minimum of -7. The
            ' upper limit passed below is 100.
            Dim iMinValue As Integer = CInt(m_objPLUStockRec.TotalBalance * -1)

            Dim frm As New frmSetPLUStockQtySet("Adjust PLU Stock For " & m_szPLUDescription, "Total Adjustments", CInt(m_objPLUStockRec.m_dTotalAdjustments), CInt(m_objPLUStockRec.TotalBalance), False, iMinValue, 100)
            frm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frm.ShowDialog(Me)

            If frm.DialogResult = DialogResult.OK Then
                ' SelectedValue is added to the running total shown on the key. The entry recorded
                ' below carries only this change, not the new total.
                m_objPLUStockRec.m_dTotalAdjustments += frm.SelectedValue
                KeyPadControl1.SetButtonText(Adjustments_Key, 1, CStr(m_objPLUStockRec.m_dTotalAdjustments))

                UpdateBalance()

                Dim eOp As KeyboardControl.eItemChange = Nothing

                ' The direction comes from the sign of the resulting total, not from the sign of
                ' the change. For example, a -2 adjustment that leaves 5 in stock is still
                ' recorded as Increase, and any total of zero or below is recorded as Decrease.
                If m_objPLUStockRec.TotalBalance > 0 Then
                    eOp = KeyboardControl.eItemChange.Increase
                Else
                    eOp = KeyboardControl.eItemChange.Decrease
                End If

                m_objData.AddItem(cTCPClient2.cSetAdvancedPLUStockQtyData.ePLUItemType.Adjustment, Date.Now(), m_lPLUNo, frm.SelectedValue, lReason, cPluStockBuffer.BufferForPlu(m_lPLUNo), eOp)
            End If

            frm.Dispose()
            frm = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Wastage is allowed only while the total is positive. Otherwise an error is shown and nothing
    ''' is recorded.
    ''' </summary>
    Private Sub DoWasteProc()
        If m_bSending Then Exit Sub

        If m_objPLUStockRec.TotalBalance > 0 Then
            Dim bCancel As Boolean = False
            Dim objReasons As New cReasonCodes
            Dim objReason As cReasonCodesRec = Nothing

            ' Unlike InitReasons, the picker appears whenever any wastage code exists, even if
            ' there is only one. With no codes, the reason stays 0.
            If objReasons.CacheCount(cReasonCodes.eReasonCodes.Wastage) > 0 Then
                Dim frmReason As New frmSelectReasonCode

                frmReason.InitList(cReasonCodes.eReasonCodes.Wastage, Nothing)
                frmReason.ShowDialog(Me)

                If frmReason.DialogResult = Windows.Forms.DialogResult.OK Then
                    objReason = objReasons.FindCache(cReasonCodes.eReasonCodes.Wastage, frmReason.SelectedReason)
                Else
                    bCancel = True
                End If

                frmReason.Dispose()
                frmReason = Nothing
            End If

            If Not bCancel Then
                Dim lReason As Long = 0

                If objReason IsNot Nothing Then lReason = objReason.m_lCodeNo

                ' The limits 0 to the current total stop wastage from exceeding the stock on hand.
                ' CInt rounds a fractional total to the nearest integer, with halves going to the
                ' even number.
                Dim dlg As New frmSetPLUStockQtySet("PLU Wastage For " & m_szPLUDescription, "Total Wastage", CInt(m_objPLUStockRec.m_dTotalWasted), CInt(m_objPLUStockRec.TotalBalance), True, 0, CInt(m_objPLUStockRec.TotalBalance))

                dlg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                dlg.ShowDialog(Me)

                If dlg.DialogResult = DialogResult.OK Then

                    m_objPLUStockRec.m_dTotalWasted += dlg.SelectedValue
                    KeyPadControl1.SetButtonText(Wasted_Key, 1, CStr(m_objPLUStockRec.m_dTotalWasted))

                    UpdateBalance()

                    Dim eOp As KeyboardControl.eItemChange = Nothing

                    ' As with adjustments, the Increase/Decrease flag follows the sign of the
                    ' remaining total after the wastage.
                    If m_objPLUStockRec.TotalBalance > 0 Then
                        eOp = KeyboardControl.eItemChange.Increase
                    Else
                        eOp = KeyboardControl.eItemChange.Decrease
                    End If

                    m_objData.AddItem(cTCPClient2.cSetAdvancedPLUStockQtyData.ePLUItemType.Wasted, Date.Now(), m_lPLUNo, dlg.SelectedValue, lReason, cPluStockBuffer.BufferForPlu(m_lPLUNo), eOp)
                End If

                dlg.Dispose()
                dlg = Nothing
            End If
        Else
            ShowError("Error", "No Stock To Waste")
        End If
    End Sub

    ''' <summary>
    ''' The on-form buttons run the same procedures as the Adjustments and Wasted keypad keys, so
    ''' the same sending guard and stock checks apply.
    ''' </summary>
    Private Sub btnWaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWaste.Click
        DoWasteProc()
    End Sub

    Private Sub btnAdjust_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdjust.Click
        DoAdjustmentProc()
    End Sub
End Class
