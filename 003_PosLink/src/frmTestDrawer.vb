''' <summary>
''' Tests port-I/O cash drawers for the selected till model. Init loads the cCashDraw2 settings into
''' the form's text boxes and bit selectors, and DoTest writes the edited values back before firing
''' the ticked drawers. Drawer status and raw data bytes arrive as cCashDraw2 events and are shown
''' in the form. Two background loops, doDebug and DoFindStatus, step through port addresses. They
''' share the m_bThreadLoopRunning flag with the buttons that start them, so a click while a loop
''' runs stops it rather than starting another. Worker threads update the UI and show prompts
''' through SafeUpdateText, SafeUpdateBits and SafeShowMsgBox, which marshal the call onto the
''' form's thread.
''' </summary>
Public Class frmTestDrawer
    ''' <summary>
    ''' Declared WithEvents so that the OnCashDrawClosed and OnDataRecieved handlers below are wired
    ''' to this one instance. The form keeps it for its whole lifetime, and each Init or DoTest
    ''' reconfigures it in place.
    ''' </summary>
    Private WithEvents m_CashDraw As cCashDraw2 = New cCashDraw2()
    ''' <summary>
    ''' Shared by the UI thread and whichever scan thread is running. Clearing it makes the doDebug
    ''' or DoFindStatus loop exit at its next check. The start buttons read it to choose between
    ''' starting a scan and stopping one.
    ''' </summary>
    Private m_bThreadLoopRunning As Boolean

    Private Delegate Sub DelegateText(ByVal objControl As Control, ByVal szText As String)
    ''' <summary>
    ''' When called off the UI thread, it re-enters itself through a synchronous Invoke, so the
    ''' second call takes the Else branch on the control's own thread. An exception from Invoke is
    ''' swallowed, so a status update cannot end a worker thread.
    ''' </summary>
    Public Sub SafeUpdateText(ByVal objControl As Control, ByVal szText As String)
        If objControl.InvokeRequired = True Then
            Dim d As New DelegateText(AddressOf SafeUpdateText)
            Try
                objControl.Invoke(d, New Object() {objControl, szText})
            Catch ex As Exception
                'ignore
            End Try
        Else
            objControl.Text() = szText
            ' Update repaints the control at once instead of waiting for the message queue, so the
            ' new text shows while the caller carries on.
            objControl.Update()
        End If
    End Sub

    ''' <summary>
    ''' Initialises the drawer for the selected till model and then copies the resulting cCashDraw2
    ''' configuration into every field. DoTest later reads these same fields back. It runs on load,
    ''' on a user change of till model, and for each model in btnTestAll.
    ''' </summary>
    Private Sub Init()

        ' With nothing selected the model stays eUnknown. Otherwise the item data goes through
        ' Byte before becoming the enum, the same conversion btnTestAll uses on the same combo
        ' items.
        Dim enTillModel As EposDatabase.cECRRec.eTillModels = EposDatabase.cECRRec.eTillModels.eUnknown
        If (comTillModel.SelectedItemData Is Nothing = False) Then
            enTillModel = CType(comTillModel.SelectedItemData, Byte)
        End If

        ' ResetBits runs before each InitCashDrawer, so whatever state it clears is reset before
        ' the new model's settings load.
        m_CashDraw.ResetBits()
        Dim objInitResult As cCashDraw2.cInitCashDrawerResult = m_CashDraw.InitCashDrawer(gblOptions.szAppPath, enTillModel, gblOptions.objCurrentClerk)
        ' A failed init is reported only in the label. The fields below are still filled from
        ' whatever state m_CashDraw holds.
        If (objInitResult.m_bError = False) Then
            lblInitStat.Text() = "InitCashDrawer OK 64 Bit = " & m_CashDraw.Is64Bit
        Else
            lblInitStat.Text() = "Init Error: " & objInitResult.m_szError
        End If
        ' Each open-drawer mask is shown twice: as a number here and in a bit selector further
        ' down. The selectors' OnValueChanged handlers keep the text boxes in step when a bit is
        ' clicked.
        txtOpenDrawer1Value.Text() = m_CashDraw.FireDrawerBits(1).GetBitValue()
        txtOpenDrawer2Value.Text() = m_CashDraw.FireDrawerBits(2).GetBitValue()
        txtOpenDrawer3Value.Text() = m_CashDraw.FireDrawerBits(3).GetBitValue()
        txtCloseDrawerValue.Text() = m_CashDraw.ResetDrawerValue
        txtValueToSendBeforeStatus.Text() = m_CashDraw.ValueToSendToGetStatus
        chkResetDrawerValueIsReadFromOutput.Checked() = m_CashDraw.ResetDrawerValueIsPreviousValue
        comWinBond.SelectedItemData() = m_CashDraw.UseWinbondDriver

        ' Each closed-state selector is cleared, and then its boxes 1 to 8 are set from bits 0x01
        ' to 0x80 of that drawer's closed mask, one call per bit. The BitValue result goes
        ' straight into SetBit, so each box takes on the mask's state for that bit.
        BitDrawer1ClosedValue.Reset()
        BitDrawer1ClosedValue.SetBit(1, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit1_001))
        BitDrawer1ClosedValue.SetBit(2, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit2_002))
        BitDrawer1ClosedValue.SetBit(3, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit3_004))
        BitDrawer1ClosedValue.SetBit(4, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit4_008))
        BitDrawer1ClosedValue.SetBit(5, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit5_016))
        BitDrawer1ClosedValue.SetBit(6, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit6_032))
        BitDrawer1ClosedValue.SetBit(7, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit7_064))
        BitDrawer1ClosedValue.SetBit(8, m_CashDraw.DrawerClosedBits(1).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit8_128))

        BitDrawer2ClosedValue.Reset()
        BitDrawer2ClosedValue.SetBit(1, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit1_001))
        BitDrawer2ClosedValue.SetBit(2, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit2_002))
        BitDrawer2ClosedValue.SetBit(3, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit3_004))
        BitDrawer2ClosedValue.SetBit(4, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit4_008))
        BitDrawer2ClosedValue.SetBit(5, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit5_016))
        BitDrawer2ClosedValue.SetBit(6, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit6_032))
        BitDrawer2ClosedValue.SetBit(7, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit7_064))
        BitDrawer2ClosedValue.SetBit(8, m_CashDraw.DrawerClosedBits(2).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit8_128))

        BitDrawer3ClosedValue.Reset()
        BitDrawer3ClosedValue.SetBit(1, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit1_001))
        BitDrawer3ClosedValue.SetBit(2, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit2_002))
        BitDrawer3ClosedValue.SetBit(3, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit3_004))
        BitDrawer3ClosedValue.SetBit(4, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit4_008))
        BitDrawer3ClosedValue.SetBit(5, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit5_016))
        BitDrawer3ClosedValue.SetBit(6, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit6_032))
        BitDrawer3ClosedValue.SetBit(7, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit7_064))
        BitDrawer3ClosedValue.SetBit(8, m_CashDraw.DrawerClosedBits(3).BitValue(cCashDraw2.cBitMask.cBit.eBit.eBit8_128))

        ' Output addresses are shown as the text m_CashDraw holds. doDebug later parses drawer 1's
        ' address as hex.
        txtDrawer1OutputAddress.Text() = m_CashDraw.DrawOutPutAddress(1)
        txtDrawer2OutputAddress.Text() = m_CashDraw.DrawOutPutAddress(2)
        txtDrawer3OutputAddress.Text() = m_CashDraw.DrawOutPutAddress(3)

        chkUseInpout32Driver.Checked() = m_CashDraw.UseInpout32Driver
        txtDelay.Text() = m_CashDraw.DelayOnDrawerFire

        txtDrawerInputAddress.Text() = m_CashDraw.DrawInPutAddress

        BitDrawer1Value.Value = CInt(m_CashDraw.FireDrawerBits(1).GetBitValue())
        BitDrawer2Value.Value = CInt(m_CashDraw.FireDrawerBits(2).GetBitValue())
        BitDrawer3Value.Value = CInt(m_CashDraw.FireDrawerBits(3).GetBitValue())
        BitCloseDrawerValue.Value = CInt(m_CashDraw.ResetDrawerValue)
        txtValueToSendBeforeStatus.Text() = m_CashDraw.ValueToSendToGetStatus
    End Sub

    ''' <summary>
    ''' Copies every field back into m_CashDraw and fires the ticked drawers. Status reading is
    ''' stopped first so that background reads do not run while the settings are rewritten and the
    ''' drawers fire. At the end it is restarted only if Read Status is ticked.
    ''' </summary>
    Private Sub DoTest()
        m_CashDraw.StopReadStatus()

        m_CashDraw.ResetBits()
        ' The closed masks are emptied before being rebuilt from the selectors with AddBit. A box
        ' in neither the enabled nor the disabled state therefore leaves its bit out of the mask
        ' instead of keeping an old value.
        m_CashDraw.DrawerClosedBits(1).Reset()
        m_CashDraw.DrawerClosedBits(2).Reset()
        m_CashDraw.DrawerClosedBits(3).Reset()

        ' All three drawer slots are switched on for port-driver use on every test, whatever Init
        ' loaded for the model.
        m_CashDraw.SetSupportsPortDriver(1, True)
        m_CashDraw.SetSupportsPortDriver(2, True)
        m_CashDraw.SetSupportsPortDriver(3, True)

        ' CByte throws OverflowException for values outside 0 to 255. An entry of 300, for
        ' example, ends the test here before any drawer is fired.
        m_CashDraw.FireDrawerBits(1).SetBitValue(CByte(txtOpenDrawer1Value.LongValue))
        m_CashDraw.FireDrawerBits(2).SetBitValue(CByte(txtOpenDrawer2Value.LongValue))
        m_CashDraw.FireDrawerBits(3).SetBitValue(CByte(txtOpenDrawer3Value.LongValue))

        ' BitPos is cast straight to the eBit enum, so the selector's bit positions must use the
        ' same numbering as eBit for the mask to receive the intended bit.
        For Each colClosedBit As CustomControl.BitSelector.cBox In BitDrawer1ClosedValue.GetBits()
            Select Case colClosedBit.m_eCheckState
                Case CustomControl.BitSelector.cBox.eCheckState.eEnabled
                    m_CashDraw.DrawerClosedBits(1).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), True)
                Case CustomControl.BitSelector.cBox.eCheckState.eDisabled
                    m_CashDraw.DrawerClosedBits(1).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), False)
            End Select
        Next
        For Each colClosedBit As CustomControl.BitSelector.cBox In BitDrawer2ClosedValue.GetBits
            Select Case colClosedBit.m_eCheckState
                Case CustomControl.BitSelector.cBox.eCheckState.eEnabled
                    m_CashDraw.DrawerClosedBits(2).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), True)
                Case CustomControl.BitSelector.cBox.eCheckState.eDisabled
                    m_CashDraw.DrawerClosedBits(2).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), False)
            End Select
        Next
        For Each colClosedBit As CustomControl.BitSelector.cBox In BitDrawer3ClosedValue.GetBits
            Select Case colClosedBit.m_eCheckState
                Case CustomControl.BitSelector.cBox.eCheckState.eEnabled
                    m_CashDraw.DrawerClosedBits(3).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), True)
                Case CustomControl.BitSelector.cBox.eCheckState.eDisabled
                    m_CashDraw.DrawerClosedBits(3).AddBit(CType(colClosedBit.BitPos, cCashDraw2.cBitMask.cBit.eBit), False)
            End Select
        Next

        ' The addresses are passed as raw text, without parsing them here.
        m_CashDraw.SetDrawOutPutAddress(1, txtDrawer1OutputAddress.Text)
        m_CashDraw.SetDrawOutPutAddress(2, txtDrawer2OutputAddress.Text)
        m_CashDraw.SetDrawOutPutAddress(3, txtDrawer3OutputAddress.Text)

        m_CashDraw.UseInpout32Driver = chkUseInpout32Driver.Checked
        m_CashDraw.DelayOnDrawerFire = CInt(txtDelay.LongValue)
        m_CashDraw.DrawInPutAddress = txtDrawerInputAddress.Text()
        m_CashDraw.ValueToSendToGetStatus = CByte(txtValueToSendBeforeStatus.LongValue)

        m_CashDraw.ResetDrawerValue = CByte(txtCloseDrawerValue.LongValue)
        m_CashDraw.ResetDrawerValueIsPreviousValue = chkResetDrawerValueIsReadFromOutput.Checked

        ' Each result stays Nothing unless its drawer is ticked. This is how the report below
        ' skips drawers that were not fired.
        Dim objResult1, objResult2, objResult3 As cCashDraw2.cOpenDrawerResult
        objResult1 = Nothing
        objResult2 = Nothing
        objResult3 = Nothing
        ' One device record serves all three fires. Only m_iCDPort changes between the
        ' OpenPortIODrawer calls, so each call uses the port number of the drawer being fired.
        Dim objExternalDevice As EposDatabase.cExternalDevicesRec = New EposDatabase.cExternalDevicesRec
        objExternalDevice.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.ePortIo

        If (chkDrawer1.Checked() = True) Then
            objExternalDevice.m_iCDPort = 1
            objResult1 = m_CashDraw.OpenPortIODrawer(objExternalDevice)
        End If
        If (chkDrawer2.Checked() = True) Then
            objExternalDevice.m_iCDPort = 2
            objResult2 = m_CashDraw.OpenPortIODrawer(objExternalDevice)
        End If
        If (chkDrawer3.Checked() = True) Then
            objExternalDevice.m_iCDPort = 3
            objResult3 = m_CashDraw.OpenPortIODrawer(objExternalDevice)
        End If

        ' Only failures are reported, so a fully successful test shows no message. For example, if
        ' drawer 1 fails with an empty ErrorDescription and drawer 3 opens, the message is the
        ' single line "Drawer1 Opened: False".
        Dim szMessage As String = String.Empty
        If (objResult1 Is Nothing = False) Then
            If (objResult1.DrawerOpened = False) Then
                szMessage &= "Drawer1 Opened: " & objResult1.DrawerOpened
                If (objResult1.ErrorDescription.Length > 0) Then
                    szMessage &= " Error: " & objResult1.ErrorDescription
                End If
                szMessage &= vbNewLine
            End If
        End If
        If (objResult2 Is Nothing = False) Then
            If (objResult2.DrawerOpened = False) Then
                szMessage &= "Drawer2 Opened: " & objResult2.DrawerOpened
                If (objResult2.ErrorDescription.Length > 0) Then
                    szMessage &= " Error: " & objResult2.ErrorDescription
                End If
                szMessage &= vbNewLine
            End If
        End If
        If (objResult3 Is Nothing = False) Then
            If (objResult3.DrawerOpened = False) Then
                szMessage &= "Drawer3 Opened: " & objResult3.DrawerOpened
                If (objResult3.ErrorDescription.Length > 0) Then
                    szMessage &= " Error: " & objResult3.ErrorDescription
                End If
                szMessage &= vbNewLine
            End If
        End If
        If (szMessage.Length > 0) Then
            ' Here 20 is the auto-close timeout and 1 selects the OK-only layout in
            ' SafeShowMsgBox.
            SafeShowMsgBox("", szMessage, 20, 1)
        End If

        ' This is the single place where status reading is restarted after the test, and only when
        ' the user asks for it.
        If (chkReadStatus.Checked = True) Then
            m_CashDraw.StartReadStatus()
        Else
            m_CashDraw.StopReadStatus()
        End If
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        DoTest()
    End Sub

    ''' <summary>
    ''' Clearing the flag ends a running scan loop at its next check. Stopping the status read here
    ''' halts the drawer events that update this form's controls.
    ''' </summary>
    Private Sub frmTestDrawer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        m_bThreadLoopRunning = False
        m_CashDraw.StopReadStatus()
    End Sub


    ''' <summary>
    ''' Both combos must be filled before the till model is selected and Init runs, because Init
    ''' reads comTillModel.SelectedItemData and sets comWinBond.SelectedItemData.
    ''' </summary>
    Private Sub frmTestDrawer_Load(sender As Object, e As EventArgs) Handles Me.Load
        cCashDraw2.InitWinBondComobo(comWinBond)
        EposDatabase.cTerminalConfig.InitTillModelCombo(comTillModel)

        comTillModel.SelectedItemData() = gblOptions.cThisECR.EcrModel

        Init()
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted is raised for user changes, not for the programmatic selection in
    ''' Load or btnTestAll, so those paths call Init themselves.
    ''' </summary>
    Private Sub comTillModel_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comTillModel.SelectionChangeCommitted
        Init()
    End Sub

    Private Sub frmTestDrawer_OnOKPressed(sender As Object, e As System.EventArgs) Handles Me.OnOKPressed
        m_CashDraw.StopReadStatus()
        Me.Close()
    End Sub

    ''' <summary>
    ''' This event is raised by cCashDraw2, so updates go through SafeUpdateText in case it arrives
    ''' off the UI thread. Each box shows DrawerClosed(n).ToString() for drawers 1 to 3.
    ''' DoFindStatus parses txtDrawer1Stat as a hex start address and writes the found port back
    ''' into it.
    ''' </summary>
    Private Sub m_CashDraw_OnCashDrawClosed(sender As Object, e As cCashDraw2.CashDrawerEventArgs) Handles m_CashDraw.OnCashDrawClosed
        SafeUpdateText(txtDrawer1Stat, e.DrawerClosed(1).ToString())
        SafeUpdateText(txtDrawer2Stat, e.DrawerClosed(2).ToString())
        SafeUpdateText(txtDrawer3Stat, e.DrawerClosed(3).ToString())
    End Sub

    ''' <summary>
    ''' Shows the received byte in decimal, in two-digit hex and as bits. For example, 10 appears as
    ''' "10" and "0A", with bits 0x02 and 0x08 set in BitReturnData.
    ''' </summary>
    Private Sub m_CashDraw_OnDataRecieved(sender As Object, e As cCashDraw2.CashDrawerEventArgs) Handles m_CashDraw.OnDataRecieved
        SafeUpdateText(txtDataValue, e.ByteVal().ToString)
        SafeUpdateText(txtDataHex, Hex(e.ByteVal).PadLeft(2, "0"c))
        SafeUpdateBits(CInt(e.ByteVal))
    End Sub

    Private Delegate Sub DelegateBits(ByVal iValue As Integer)
    ''' <summary>
    ''' Unlike SafeUpdateText, this posts the call with BeginInvoke and returns at once, so the
    ''' thread raising the event does not wait for the selector to redraw.
    ''' </summary>
    Private Sub SafeUpdateBits(ByVal iValue As Integer)
        If BitReturnData.InvokeRequired = True Then
            Try
                BitReturnData.BeginInvoke(New DelegateBits(AddressOf SafeUpdateBits), New Object() {iValue})
            Catch ex As Exception
                'ignore
            End Try
        Else
            BitReturnData.Value = iValue
        End If
    End Sub

    Private Function ToBinary(ByVal x As Long) As String
        Dim s As String = String.Empty
        Do
            If x Mod 2 <> 0 Then
                s = "1" + s
            Else
                s = "0" + s
            End If
            x \= 2
        Loop While x >= 1
        Return s
    End Function

    Private Sub chkDrawer2_CheckedChanged(sender As Object, e As EventArgs) Handles chkDrawer2.CheckedChanged

    End Sub

    ''' <summary>
    ''' Each bit selector pushes its new value into the matching text box. DoTest reads the text
    ''' boxes, not the selectors, so this keeps a clicked bit in effect.
    ''' </summary>
    Private Sub BitSelector1_OnValueChanged(sender As System.Object, e As CustomControl.BitSelector.BitSelectorEventArgs) Handles BitDrawer1Value.OnValueChanged
        SafeUpdateText(txtOpenDrawer1Value, e.Value)
    End Sub
    Private Sub BitSelector2_OnValueChanged(sender As System.Object, e As CustomControl.BitSelector.BitSelectorEventArgs) Handles BitDrawer2Value.OnValueChanged
        SafeUpdateText(txtOpenDrawer2Value, e.Value)
    End Sub
    Private Sub BitSelector3_OnValueChanged(sender As System.Object, e As CustomControl.BitSelector.BitSelectorEventArgs) Handles BitDrawer3Value.OnValueChanged
        SafeUpdateText(txtOpenDrawer3Value, e.Value)
    End Sub
    Private Sub BitCloseDrawerValue_OnValueChanged(sender As System.Object, e As CustomControl.BitSelector.BitSelectorEventArgs) Handles BitCloseDrawerValue.OnValueChanged
        SafeUpdateText(txtCloseDrawerValue, e.Value)
    End Sub

    ''' <summary>
    ''' Works as a start/stop toggle. If a scan is running, clearing the flag stops it. Otherwise
    ''' doDebug starts on a new thread so that its prompts and sleeps do not block the form.
    ''' </summary>
    Private Sub FsButton1_Click(sender As Object, e As EventArgs) Handles btnDebug.Click
        If (m_bThreadLoopRunning = True) Then
            m_bThreadLoopRunning = False
            SafeShowMsgBox("", "Process Stopped", 0, 1)
            Return
        End If
        Dim objThread As New Threading.Thread(AddressOf doDebug)
        objThread.Start()
    End Sub

    ''' <summary>
    ''' Scans output port addresses one at a time, starting from drawer 1's address or from one past
    ''' the address saved in Hex.tmp. It writes the fire mask 0xFF to each address and records its
    ''' progress so a later run can resume.
    ''' </summary>
    Private Sub doDebug()
        m_CashDraw.StopReadStatus()

        ' The text is read as hex. For example, "1F0" becomes &H1F0, which is 496.
        Dim iPort As Integer = CInt("&H" & txtDrawer1OutputAddress.Text)
        Dim eResponse As frmPopupBase.eButtonSelected
        Dim bDone As Boolean = False
        Dim orgTempFile As String = gblOptions.szAppPath & "Hex.tmp"
        Dim szSaveLine As String = String.Empty
        Dim szBakFileName As String = gblOptions.szAppPath & "Hex.bak"
        Dim fileNum As Integer = 0

        ' Button 1, or letting the prompt time out (the timeout selects button 1), means a full
        ' run: no prompt for each port, plus an offer to resume from the saved address.
        eResponse = SafeShowMsgBox("", "Full Run", 20, 2)
        If (eResponse = frmPopupBase.eButtonSelected.eButton1) Then
            bDone = True
            If (IO.File.Exists(orgTempFile) = True) Then
                Dim objReader As System.IO.StreamReader = Nothing
                objReader = EposDatabase.cUtilities.OpenFileStreamReader(orgTempFile)
                If (objReader Is Nothing = False) Then
                    Try
                        szSaveLine = objReader.ReadLine()
                    Catch ex As Exception
                        szSaveLine = String.Empty
                    End Try
                    EposDatabase.cUtilities.CloseStreamReader(objReader)
                End If
                ' The If turns a Nothing from ReadLine on an empty file into an empty string
                ' before Trim runs.
                szSaveLine = If(szSaveLine, String.Empty).Trim
                If (szSaveLine.Length > 0) Then
                    eResponse = SafeShowMsgBox(String.Empty, "Continue From HEX " & szSaveLine, 20, 2)
                    If (eResponse <> frmPopupBase.eButtonSelected.eButton1) Then
                        szSaveLine = String.Empty
                    End If
                End If
            End If

        End If
        ' A resume starts one past the saved address because the saved one was already fired. For
        ' example, a saved "1F0" gives 0x1F1. An unparsable line falls back to the text box
        ' address, as does a declined or absent resume.
        If szSaveLine.Length > 0 Then
            Try
                iPort = CInt("&H" & szSaveLine)
                iPort += 1
            Catch ex As Exception
                iPort = CInt("&H" & txtDrawer1OutputAddress.Text)
            End Try
        End If

        m_bThreadLoopRunning = True

        Dim objExternalDevice As EposDatabase.cExternalDevicesRec = New EposDatabase.cExternalDevicesRec
        objExternalDevice.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.ePortIo
        objExternalDevice.m_iCDPort = 1

        ' Each pass fires drawer 1 at the current address, records that address and then advances
        ' by one. The loop ends when the flag is cleared by a button or by closing the form, or
        ' when the user cancels a per-port prompt outside a full run.
        While (m_bThreadLoopRunning = True)
            SafeUpdateText(lblStat, "Port: " & Hex(iPort).PadLeft(4, "0"c))
            If (bDone = False) Then
                eResponse = SafeShowMsgBox(String.Empty, "Try With Port H" & Hex(iPort).PadLeft(4, "0"c), 20, 2)
            Else
                eResponse = frmPopupBase.eButtonSelected.eButton1
            End If
            If (eResponse <> frmPopupBase.eButtonSelected.eButton1) Then
                m_bThreadLoopRunning = False
                Exit While
            End If

            ' Setting 0xFF turns on all eight bits of drawer 1's fire mask for every address
            ' tried, and the input address is set to "0".
            m_CashDraw.FireDrawerBits(1).SetBitValue(&HFF)

            m_CashDraw.SetDrawOutPutAddress(1, Hex(iPort))
            m_CashDraw.DrawInPutAddress = "0"

            Dim objResult As cCashDraw2.cOpenDrawerResult = m_CashDraw.OpenPortIODrawer(objExternalDevice)
            ' The 200 ms pause between the fire and the next address paces the scan.
            System.Threading.Thread.Sleep(200)

            ' The previous Hex.tmp is moved to one of Hex.0 to Hex.4 in rotation, with fileNum
            ' wrapping from 4 back to 0, which keeps up to five earlier copies. Hex.tmp is then
            ' rewritten with the address just fired, which is the value the resume path reads.
            szBakFileName = gblOptions.szAppPath & "Hex." & fileNum
            EposDatabase.cUtilities.MoveFileEx(orgTempFile, szBakFileName)
            Dim str As String = Hex(iPort)
            Dim objWriter As System.IO.StreamWriter = EposDatabase.cUtilities.OpenStreamWriter(orgTempFile, False, False)
            If (objWriter Is Nothing = False) Then
                objWriter.WriteLine(str)
                EposDatabase.cUtilities.CloseStreamWriter(objWriter)
            End If
            iPort += 1
            fileNum += 1
            If (fileNum > 4) Then
                fileNum = 0
            End If
        End While
    End Sub

    ''' <summary>
    ''' Steps drawer 1's open value up by one, wrapping 255 to 0, and fires at once through DoTest.
    ''' Val returns 0 for non-numeric text, so a blank box steps to 1.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim iVal As Int64
        Try
            iVal = CLng(Val(txtOpenDrawer1Value.Text()))
        Catch ex As Exception
            iVal = 0
        End Try
        iVal += 1
        If (iVal > 255) Then
            iVal = 0
        End If
        txtOpenDrawer1Value.Text() = iVal
        BitDrawer1Value.Value = CInt(iVal)
        btnTest_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Steps drawer 1's open value down by one, wrapping 0 to 255. A blank box reads as 0 and
    ''' therefore steps to 255 before DoTest fires.
    ''' </summary>
    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        Dim iVal As Int64
        Try
            iVal = CLng(Val(txtOpenDrawer1Value.Text()))
        Catch ex As Exception
            iVal = 0
        End Try
        iVal -= 1
        If (iVal < 0) Then
            iVal = 255
        End If
        txtOpenDrawer1Value.Text() = iVal
        BitDrawer1Value.Value = CInt(iVal)
        btnTest_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Scans input ports upward from the hex address in txtDrawer1Stat, reading each one. It stops
    ''' on the first value other than 0 or 0xFF that the user confirms, or when the flag is cleared.
    ''' The confirmed address is written back into txtDrawer1Stat in hex.
    ''' </summary>
    Private Sub DoFindStatus()
        m_CashDraw.StopReadStatus()

        Dim n As Integer
        Dim byValue As Byte
        Dim ideviceNo As String = String.Empty
        Try
            ' The text is parsed as hex, so "3F" gives 63. The prompt below shows n in decimal,
            ' while lblStat shows it as four hex digits.
            n = CInt("&H" & txtDrawer1Stat.Text)
        Catch ex As Exception
            SafeShowMsgBox(String.Empty, "Drawer1 Closed must hold a hex number", 20, 1)
            Return
        End Try

        Dim eResponse As frmPopupBase.eButtonSelected = SafeShowMsgBox(String.Empty, "Full Run From " & n, 20, 2)
        If (eResponse = frmPopupBase.eButtonSelected.eButton1) Then
            m_bThreadLoopRunning = True
            While m_bThreadLoopRunning = True
                SafeUpdateText(lblStat, "Port: " & Hex(n).PadLeft(4, "0"c))
                byValue = m_CashDraw.ReadPort(n)

                Threading.Thread.Sleep(20)
                ' Reads of 0 and 0xFF are passed over without a prompt. The 20 ms sleep before the
                ' check paces the reads.
                If (byValue <> 0 AndAlso byValue <> Byte.MaxValue) Then
                    eResponse = SafeShowMsgBox(String.Empty, "Response From Port: " & n & " Val = " & byValue, 20, 2)
                    If (eResponse = frmPopupBase.eButtonSelected.eButton1) Then
                        SafeUpdateText(txtDrawer1Stat, Hex(n))
                        m_bThreadLoopRunning = False
                        Exit While
                    End If
                End If
                n += 1
            End While
        End If
    End Sub


    Private Delegate Function DelegateShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal iButtons As Integer) As frmPopupBase.eButtonSelected
    ''' <summary>
    ''' Shows a frmMsgBox modally on the UI thread and returns the button chosen. From a worker
    ''' thread it Invokes itself synchronously and takes the returned enum. If Invoke throws or
    ''' returns something that is not an eButtonSelected, eButton2 is returned, so loops that
    ''' continue only on eButton1 stop.
    ''' </summary>
    Private Function SafeShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal iButtons As Integer) As frmPopupBase.eButtonSelected
        If (Me.InvokeRequired = True) Then
            Dim d As New DelegateShowMsgBox(AddressOf SafeShowMsgBox)
            Dim eResult As Object = Nothing
            Dim eProcessResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2
            Try
                eResult = Me.Invoke(d, New Object() {szTitle, szMessage, iTimeOut, iButtons})
            Catch ex As Exception
                'ignore
            End Try
            If (eResult Is Nothing = False AndAlso TypeOf (eResult) Is frmPopupBase.eButtonSelected) Then
                eProcessResult = CInt(eResult)
            End If
            Return eProcessResult
        Else
            Dim objThingToSay As New frmMsgBox(szTitle, szMessage)
            ' An iButtons value of 1 gives OK only; any other value gives OK and Cancel.
            If (iButtons = 1) Then
                objThingToSay.initOK()
            Else
                objThingToSay.initOKCancel()
            End If
            ' On timeout the box selects eButton1, so a prompt left unanswered counts as the first
            ' button.
            objThingToSay.SetAutoCloseTimeOut(iTimeOut, frmPopupBase.eButtonSelected.eButton1)
            objThingToSay.TopMost = True
            objThingToSay.ShowDialog()
            Dim eProcResult As frmPopupBase.eButtonSelected = objThingToSay.ButtonSelected
            ' The result is read before Dispose so that ButtonSelected is taken from a live form.
            objThingToSay.Dispose()
            objThingToSay = Nothing
            Return eProcResult
        End If
    End Function

    ''' <summary>
    ''' Works as the same start/stop toggle as btnDebug, running DoFindStatus on a new thread so the
    ''' form stays responsive during the scan.
    ''' </summary>
    Private Sub btnFindStatus_Click(sender As Object, e As EventArgs) Handles btnFindStatus.Click
        If (m_bThreadLoopRunning = True) Then
            m_bThreadLoopRunning = False
            SafeShowMsgBox("", "Process Stopped", 0, 1)
            Return
        End If
        Dim objThread As New Threading.Thread(AddressOf DoFindStatus)
        objThread.Start()
    End Sub

    ''' <summary>
    ''' Walks every till model in the combo except eUnknown and eRaspberryPi and asks about each in
    ''' turn. Button 1 selects the model, runs Init and fires through DoTest. Button 3 ends the
    ''' walk. Any other button moves on to the next model. Drawer 1 is ticked first, so each test
    ''' fires at least that drawer.
    ''' </summary>
    Private Sub btnTestAll_Click(sender As Object, e As EventArgs) Handles btnTestAll.Click
        chkDrawer1.Checked = True
        Dim eTillModel As EposDatabase.cECRRec.eTillModels
        Dim eProcess As frmPopupBase.eButtonSelected
        For Each tillModelItem As CustomControl.ComboBoxExItem In comTillModel.Items
            eTillModel = CType(tillModelItem.ItemData, Byte)
            Select Case eTillModel
                Case EposDatabase.cECRRec.eTillModels.eUnknown
                    Continue For
                Case EposDatabase.cECRRec.eTillModels.eRaspberryPi
                    Continue For
                Case Else
                    Dim objMsgBox As New PosLink.frmMsgBox("Test", "Test: " & EposDatabase.cTerminalConfig.ModelDisplayString(eTillModel))
                    objMsgBox.initYesNoCancel()
                    objMsgBox.ShowDialog()
                    eProcess = objMsgBox.ButtonSelected
                    objMsgBox.Dispose()
                    Select Case eProcess
                        Case frmPopupBase.eButtonSelected.eButton3
                            Return
                        Case frmPopupBase.eButtonSelected.eButton1
                            ' Setting SelectedItem in code does not raise
                            ' SelectionChangeCommitted, so Init is called explicitly so that
                            ' DoTest uses this model's settings.
                            comTillModel.SelectedItem() = tillModelItem
                            Init()
                            DoTest()
                    End Select
            End Select
        Next
    End Sub

    ''' <summary>
    ''' When an item is selected, its data becomes the Winbond driver version, which is written to
    ''' m_CashDraw only when it differs from the current setting.
    ''' </summary>
    Private Sub comWinBond_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles comWinBond.SelectionChangeCommitted
        If (comWinBond.SelectedItemData Is Nothing = False) Then
            Dim eWinBondVer As cCashDraw2.eWinBondVer = comWinBond.SelectedItemData
            If (m_CashDraw.UseWinbondDriver <> eWinBondVer) Then
                m_CashDraw.UseWinbondDriver = eWinBondVer
            End If
        End If

    End Sub

End Class
