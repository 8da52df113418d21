' Handles table plan events, keyboard wedge input and the start and stop of external links for the
' POS engine. A drop on the table plan opens a booked table or books the next free one. Wedge key
' presses feed the numeric keypad, and card swipes go to terminal unlock, clerk logon or logoff,
' or card handling. The Init and Close routines start or stop stock sync, the Steltronic link, the
' two transaction XML senders, the StockNet web socket and the TLS 1.2 check. InitAfterTermConfig
' runs these in a fixed order after terminal configuration loads. Swipe handling sets and later
' restores HandleKeyCount, ProcessingKeyboardInput, the keyboard enable state and the inactivity
' timer, which the rest of the engine also reads.
Option Explicit On
Imports CustomControl
Imports EposDatabase
Imports PosLink.EngineEnums
Imports PosLink.cSteltronicInterface

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Privates"

    ''' <summary>
    ''' Signature used to run InitPLUStockAdvanced again on the base form's UI thread through
    ''' Invoke.
    ''' </summary>
    Private Delegate Sub DelegateInitPLUStockAdvanced()

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs only when a clerk with an ID of 1 or more is signed on and the drop carried a non-empty
    ''' data string; otherwise the drop is ignored.
    ''' </summary>
    Private Sub m_objTablePlan_OnDropData(ByVal sender As System.Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles m_objTablePlan.OnDropData
        ' Sleep(0) gives up the rest of the thread's time slice before the drop is handled.
        Threading.Thread.Sleep(0)
        If gblOptions.objCurrentClerk IsNot Nothing Then
            If (gblOptions.objCurrentClerk.ClerkID >= 1) Then
                If e.DataString IsNot Nothing Then
                    If e.DataString.Length > 0 Then
                        Dim szCmd As String = String.Empty
                        ' Fields are separated by Chr(3). Only field 0 (the command), field 2 (the
                        ' payload) and field 7 are read, and all other positions are skipped.
                        Dim Parts() As String = e.DataString.Split(Chr(3))
                        Dim szTag2 As String = String.Empty
                        Dim iTag3 As Integer
                        Dim szTag4 As String = String.Empty
                        Dim szTag5 As String = String.Empty
                        Dim lTag6 As Integer
                        Dim i As Integer
                        ' Example: "TABLEBOOKINGS" & Chr(3) & "x" & Chr(3) & "Main,12" gives szCmd
                        ' "TABLEBOOKINGS" and szTag5 "Main,12". A string with fewer fields leaves
                        ' the later tags at their defaults.
                        For i = 0 To Parts.Length - 1
                            Select Case (i)
                                Case 0
                                    szCmd = cUtilities.StringtoString(Parts(i))
                                Case 2
                                    szTag5 = cUtilities.StringtoString(Parts(i))
                                Case 7
                                    lTag6 = cUtilities.StringToInt(Parts(i))
                            End Select
                        Next i
                        ' ToUpper makes the command match case-insensitive; an unknown command
                        ' does nothing.
                        Select Case (szCmd.ToUpper)
                            Case Is = "TABLEBOOKINGS"
                                ' The payload must split into exactly two comma-separated parts;
                                ' "Main,12" gives plan "Main", and a payload with no comma or with
                                ' extra commas is ignored.
                                Dim strParts As String() = szTag5.Split(","c)
                                If strParts.Length = 2 Then
                                    Dim szTablePlan As String = strParts(0)
                                    Dim szTable As String = strParts(1)
                                    ' The table opened is the drop target's table number, with the
                                    ' plan name from the payload. On success the table plan goes
                                    ' back to the function bar and the current mode is exited.
                                    If OpenTable(m_ObjJournal, gblOptions.objCurrentTransaction, cTransaction.eTrackType.eNoTypeEntered, True, e.Table.m_lTableNo, False, True, True, gblOptions.objCurrentClerk, New PosLinkKeyEventArgs, Me.m_objRearForm, False, False, szTablePlan, String.Empty, Nothing, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice) = True Then
                                        Me.m_eTablePlanFunctionView = eTablePlanFunctionView.eFunctionBar
                                        ExitCurrentMode(gblOptions.objCurrentTransaction)
                                    End If
                                End If
                            Case Is = "TABLENEXTFREE"
                                ' The availability record is rebuilt from the payload string, and
                                ' its covers value becomes both the default and the limit for the
                                ' covers prompt.
                                Dim Table As New cResTableInterface.cTableAvailInfo("", 0)
                                Table.DecodeSendString(szTag5)
                                Dim iCovers As Integer = Table.m_iCovers
                                Dim eButtonResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                                Dim objCollection As New ArrayList
                                objCollection.Add(Table)
                                Dim objEntry As New frmEntry("Enter Covers", cMagCardConfig.eNumCardTypes.eNone, 2, False, False, "")
                                ' A record with 0 covers sets no maximum on the entry form.
                                If iCovers > 0 Then
                                    objEntry.MaxValue = iCovers
                                End If
                                objEntry.ShowDialog(m_ObjBaseForm)
                                If objEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                    ' An entry of 0 or less keeps the covers from the availability
                                    ' record; for example, 4 available and 0 entered books 4.
                                    If objEntry.IntValue > 0 Then
                                        iCovers = objEntry.IntValue
                                    End If
                                    eButtonResult = frmPopupBase.eButtonSelected.eButton1
                                Else
                                    ' A cancelled covers prompt is marked as button 2, so no
                                    ' booking is made.
                                    eButtonResult = frmPopupBase.eButtonSelected.eButton2
                                End If
                                objEntry.Dispose()
                                objEntry = Nothing

                                If eButtonResult = frmPopupBase.eButtonSelected.eButton1 Then
                                    If Me.m_objResInterface IsNot Nothing Then
                                        ' A joined booking is created from a one-table list at the
                                        ' advertised time, targeted at the dropped-on table.
                                        ' Nothing happens if there is no reservation interface.
                                        Dim objResult As cResTableInterface.cCreateBookingResult = Me.m_objResInterface.CreateJoinedBooking(Table.m_dtTime, iCovers, objCollection, String.Empty, e.Table.m_lTableNo)
                                        ' An error state of 0 means the booking succeeded. The
                                        ' code then waits half a second and opens the table with
                                        ' the new booking's ResCheckID and the advertised table
                                        ' number.
                                        If objResult.m_eErrorState = 0 Then
                                            System.Threading.Thread.Sleep(500)
                                            If OpenTable(m_ObjJournal, gblOptions.objCurrentTransaction, cTransaction.eTrackType.eNoTypeEntered, True, e.Table.m_lTableNo, False, True, True, gblOptions.objCurrentClerk, New PosLinkKeyEventArgs, Me.m_objRearForm, False, False, objResult.m_objBooking.ResCheckID, Table.m_szNumber, Nothing, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice) = True Then
                                                Me.m_eTablePlanFunctionView = eTablePlanFunctionView.eFunctionBar
                                                ExitCurrentMode(gblOptions.objCurrentTransaction)
                                            End If
                                        Else
                                            ' On failure the reservation interface's own error
                                            ' text is shown and no table is opened.
                                            SafeShowMsgBox("Error", objResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_objTablePlan_OnTimer(ByVal sender As System.Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles m_objTablePlan.OnTimer
        ' Status refresh runs only while the table plan is showing and its timer is on.
        If Me.TablePlanMode = True AndAlso Me.m_objTablePlan.EnableTimer = True Then
            Try
                ' Exceptions are passed to DoAssert so a failed refresh does not escape the timer
                ' event.
                Me.InitTableStatus(Me.ReInitTablePan, e.GetStatus, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, True)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try
        End If
    End Sub

#End Region

#Region "Keyboard Presses"

    Private Sub m_objKeyboardInstance_OnKeyPress(ByVal sender As System.Object, ByVal e As EposDatabase.cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardInstance.OnKeyPress
        ' Wedge characters reach the numeric keyboard only in menu mode; in every other mode they
        ' are dropped here.
        Select Case (Me.CurrentMode)
            Case Is = EngineEnums.eMode.eMenu
                Me.NumericKeyboard.HandleChar(CStr(e.GetChar))
        End Select
    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As System.Object, ByVal e As EposDatabase.cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ' A beep sounds only for magnetic card swipes and only when the terminal's beep-on-swipe
        ' flag is set.
        If e.SwipeType = cKeyboardWedge.ReaderTypes.eMagCard AndAlso gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eBeepOnSwipe) Then
            CustomControl.Sounds.DoBeep(1200, 40, True)
        End If
        ' Any swipe counts as activity, clearing the screen saver and resetting the idle count
        ' before any other check.
        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.HideScreenSaver()
            m_ObjBaseForm.ResetActivity()
        End If
        Dim eCardType As cMagCardConfig.eNumCardTypes = cMagCardConfig.eNumCardTypes.eNone
        Dim objMagCardConfig As New cMagCardConfig
        Dim szRuleDesc As String = String.Empty

        ' On a locked terminal that is not in kiosk mode, every swipe is treated as an unlock
        ' attempt and the method returns, so it never reaches sales handling.
        If m_objTerminalLock IsNot Nothing AndAlso m_objTerminalLock.TerminalLocked AndAlso gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.eKiosk Then
            Dim szCode As String = String.Empty
            ' szCode keeps the first non-empty track of tracks 1 to 3, and each non-empty track is
            ' logged. Example: empty track 1 and data on tracks 2 and 3 gives szCode from track 2.
            For iTrack As Integer = 1 To 3
                If e.TrackData(iTrack).Length > 0 Then
                    If szCode.Length = 0 Then
                        szCode = e.TrackData(iTrack)
                    End If
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTerminalLock, "Track: " & CStr(iTrack) & " Unlock On Code TypeOf: " & CStr(e.SwipeType))
                End If
            Next iTrack
            ' A rule number of 0 means no card rule matched, so the raw track code is tried for
            ' the unlock.
            If objMagCardConfig.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.eNone).m_lRuleNo = 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTerminalLock, "Checking Unlock On szCode")
                m_objTerminalLock.ProcessKeyboard(CInt(e.SwipeType), szCode)
                Return
            End If
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTerminalLock, "Checking Unlock On Code")
            ' When a rule matched, the unlock is tried with the OffsetString that GetCardType left
            ' on the config object, not with the raw track.
            m_objTerminalLock.ProcessKeyboard(CInt(e.SwipeType), objMagCardConfig.OffsetString)
            Return
        End If

        ' The swipe is dropped if a payment is in progress, the engine is in condiment or PLU
        ' options mode, a table move is pending, or another key is still being handled.
        If Me.ProcessingPaymentCount <= 0 AndAlso Me.CurrentMode <> EngineEnums.eMode.eCondmentMode AndAlso Me.CurrentMode <> EngineEnums.eMode.ePluOptions AndAlso Me.MoveFromTable Is Nothing AndAlso Me.HandleKeyCount <= 0 Then
            LogDebug(m_ObjJournal, gblOptions.objCurrentTransaction, Nothing, "Swipe: " & e.SwipeType.ToString)
            ' SetProcessingKeyboardInput acts as the entry gate. Everything below clears
            ' ProcessingKeyboardInput and undoes the keyboard, HandleKeyCount and timer changes on
            ' the way out.
            If SetProcessingKeyboardInput() Then
                Dim objKeyArgs As New PosLinkKeyEventArgs
                DisableKeyboards()
                Me.HandleKeyCount += 1
                Me.InactiveTimerEnabled = False
                Select Case (e.SwipeType)
                    Case cKeyboardWedge.ReaderTypes.eDallasKeyOn
                        ' A Dallas key logon uses track 1 as the key code and needs clerk on/off
                        ' to be allowed in the current state.
                        If CanClerkOnOffMode(False) Then
                            LogonLogoff(m_ObjJournal, e.TrackData(1), cClerkRec.eLogonType.eDallasKeyLogon, False, False, True, False, False, Me.m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "OnPacketRecieved2", gblOptions.cThisECR, False)
                        End If
                    Case cKeyboardWedge.ReaderTypes.eDallasKeyOff
                        ' Key logoff needs the global disable-key-logoff option to be off, clerk
                        ' on/off to be allowed, and a clerk with an ID above 0 signed on.
                        If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDisableClerkKeyLogoff) AndAlso CanClerkOnOffMode(False) AndAlso gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID > 0 Then
                            LogonLogoff(m_ObjJournal, String.Empty, cClerkRec.eLogonType.eDallasKeyLogoff, True, False, True, False, True, Me.m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "OnPacketRecieved", gblOptions.cThisECR, False)
                        End If
                    Case Else
                        Dim bCancelled As Boolean = False
                        ' With the select-card-type option, every card rule that matches the
                        ' tracks is fetched; otherwise a single best match comes from GetCardType.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSelectCardType) Then
                            Dim objCardTypes As ArrayList = objMagCardConfig.GetAllCardTypes(e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, gblOptions.objCurrentClerk)
                            If objCardTypes IsNot Nothing Then
                                Dim objRec As cMagCardConfigRec = Nothing
                                If objCardTypes.Count > 0 Then
                                    ' With two or more matches the clerk picks one from a list.
                                    ' Cancelling sets bCancelled, and the card is then not
                                    ' handled.
                                    If objCardTypes.Count > 1 Then
                                        Dim objList As New frmListSelection
                                        objList.Title = cUsrTxt.Txt("Select Card Type")
                                        ' The long placeholder string sets the width of the Card
                                        ' Type column.
                                        objList.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Card Type"))
                                        objList.ItemPadding(20)
                                        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
                                        For Each objRec In objCardTypes
                                            If objRec IsNot Nothing Then
                                                objItem = New CustomControl.RoundedListview.RoundedListViewItem
                                                objItem.SetItem(1, 1, objRec.m_szDescription)
                                                objItem.ItemData = objRec
                                                objList.AddItem(objItem)
                                            End If
                                        Next
                                        objList.ShowDialog(m_ObjBaseForm)
                                        If objList.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                            objItem = objList.SelectedListItem
                                            If objItem IsNot Nothing Then
                                                objRec = CType(objItem.ItemData, cMagCardConfigRec)
                                                If objRec IsNot Nothing Then
                                                    eCardType = objRec.m_eRuleType
                                                    szRuleDesc = objRec.m_szDescription
                                                End If
                                            End If
                                        Else
                                            bCancelled = True
                                        End If
                                        objList.Dispose()
                                        objList = Nothing
                                    Else
                                        ' A single match is used without asking.
                                        objRec = CType(objCardTypes(0), cMagCardConfigRec)
                                        If objRec IsNot Nothing Then
                                            eCardType = objRec.m_eRuleType
                                            szRuleDesc = objRec.m_szDescription
                                        End If
                                    End If
                                Else
                                    ' With no matches the card type stays eNone, but the swipe is
                                    ' still passed on to HandleCardTypes.
                                    eCardType = cMagCardConfig.eNumCardTypes.eNone
                                End If
                                ' InitRule prepares the config object with the chosen record,
                                ' which is Nothing when no rule matched, before it is handed to
                                ' HandleCardTypes.
                                objMagCardConfig.InitRule(objRec, e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR)
                            Else
                                eCardType = cMagCardConfig.eNumCardTypes.eNone
                            End If
                        Else
                            Dim objCardResult As cMagCardConfig.cGetCardTypeResult = objMagCardConfig.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.eNone)
                            eCardType = objCardResult.m_eCardType
                            szRuleDesc = objCardResult.m_szRuleDesc
                        End If
                        If Not bCancelled Then
                            HandleCardTypes(m_ObjJournal, gblOptions.objCurrentTransaction, e.SwipeType, eCardType, objMagCardConfig, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.objCurrentClerk, objKeyArgs, Me.m_objRearForm, False, szRuleDesc, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.cThisECR)
                        End If
                End Select
                ' Restores the state changed before the Select, in reverse of the setup order.
                EnableKeyboards()
                Me.HandleKeyCount -= 1
                Me.InactiveTimerEnabled = True
                Me.ProcessingKeyboardInput = False
            End If
        End If
    End Sub

#End Region

#Region "Swipes Onward"

    ''' <summary>
    ''' Only stops the sync. The object is kept, so InitPLUStockAdvanced can start it again.
    ''' </summary>
    Public Sub CloseAdvancedPLUStock()
        If m_objAdvancedPLUStock IsNot Nothing Then
            m_objAdvancedPLUStock.StopSync()
        End If
    End Sub

    ''' <summary>
    ''' Closes the link but keeps the object, so InitSteltronic can reopen it.
    ''' </summary>
    Public Sub CloseSteltronic()
        If m_objSteltronic IsNot Nothing Then
            m_objSteltronic.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clears the reference after closing, so the next InitWebSocketConnection builds a new socket.
    ''' </summary>
    Public Sub CloseWebSocketConnection()
        If m_objStockNetWebSocket IsNot Nothing Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebSocket, "Closing Web Socket Connection")
            m_objStockNetWebSocket.Close()
            m_objStockNetWebSocket = Nothing
        End If
    End Sub

    Public Sub InitPLUStockAdvanced()
        If m_ObjBaseForm IsNot Nothing Then
            ' Off the UI thread, the method calls itself again through the form's Invoke so
            ' StartSync runs on the UI thread. Without a base form nothing starts.
            If m_ObjBaseForm.InvokeRequired Then
                Dim objDelegate As New DelegateInitPLUStockAdvanced(AddressOf InitPLUStockAdvanced)
                Try
                    m_ObjBaseForm.Invoke(objDelegate)
                Catch ex As Exception
                    cEngineBase.DoAssert(ex)
                End Try
            ElseIf m_objAdvancedPLUStock IsNot Nothing Then
                m_objAdvancedPLUStock.StartSync(gblOptions.szAppPath, gblOptions.cThisECR)
            End If
        End If
    End Sub

    Public Sub InitXMLSender()
        Dim objInterface As cInterfaces.cTransactionXMLInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTransactionXML, gblOptions.szAppPath), cInterfaces.cTransactionXMLInterface)
        ' The two senders are set up independently from the same interface record. An empty URL
        ' closes that sender, and an error on sender 1 does not stop sender 2.
        If m_objXMLSender_1 IsNot Nothing Then
            If objInterface.URL_1.Length > 0 Then
                ' Compression is on unless the interface's no-compression flag is set. Each sender
                ' is given its own queue name so their pending files stay apart.
                Dim objResult1 As cSendXMLFile.InitResult = m_objXMLSender_1.Init(gblOptions.szAppPath, objInterface.URL_1, objInterface.TimeOut_1, objInterface.HTTPHeader_1, objInterface.HTTPValue_1, Not objInterface.GetFlag1(cInterfaces.cTransactionXMLInterface.eNumFlags.eNoCompression), gblOptions.szVersionString, "TransXMLToSend_1", cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR)
                If objResult1.m_bError Then
                    SafeShowMsgBox("Transaction XML1 Error", objResult1.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            Else
                m_objXMLSender_1.Close()
            End If
        End If
        If m_objXMLSender_2 IsNot Nothing Then
            If objInterface.URL_2.Length > 0 Then
                Dim objResult2 As cSendXMLFile.InitResult = m_objXMLSender_2.Init(gblOptions.szAppPath, objInterface.URL_2, objInterface.TimeOut_2, objInterface.HTTPHeader_2, objInterface.HTTPValue_2, Not objInterface.GetFlag1(cInterfaces.cTransactionXMLInterface.eNumFlags.eNoCompression), gblOptions.szVersionString, "TransXMLToSend_2", cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR)
                If objResult2.m_bError Then
                    SafeShowMsgBox("Transaction XML2 Error", objResult2.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    Return
                End If
            Else
                m_objXMLSender_2.Close()
            End If
        End If
    End Sub

    Public Sub InitSteltronic()
        If m_objSteltronic IsNot Nothing Then
            Dim objInterface As cInterfaces.cSteltronicInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eSteltronic, gblOptions.szAppPath), cInterfaces.cSteltronicInterface)
            ' A port of 0 or less turns the link off by closing it. A positive port starts it with
            ' the web service credentials and the configured SSL certificate name.
            If objInterface.PortNo > 0 Then
                Dim objResult As cSteltronicInterface.cResult = m_objSteltronic.Init(objInterface.PortNo, gblOptions.szAppPath, gblOptions.cThisECR, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objInterface.SSLFriendlyName)
                If objResult.m_bError Then
                    SafeShowMsgBox("Steltronic Error", objResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    Return
                End If
            Else
                m_objSteltronic.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the socket is disabled, no URL can be built, or it is already
    ''' connected. Otherwise it returns the result of the connect attempt. Status text is written to
    ''' objLabel.
    ''' </summary>
    Public Function InitWebSocketConnection(ByRef objLabel As System.Windows.Forms.Label) As cWebSocket.cResult
        Dim objWebSocketStatus As cWebSocket.cResult = Nothing
        Dim objInterface As cInterfaces.cStockLinkInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eStockLink, gblOptions.szAppPath), cInterfaces.cStockLinkInterface)
        If objInterface.Flag1(cInterfaces.cStockLinkInterface.eNumFlags.eEnableWebSocket) Then
            ' The token is a salted SHA1 hash of "username:password"; the hash is sent instead of
            ' the credentials.
            Dim szToken As String = cUtilities.CreateSHA1Hash(cGlobalOptions.GetOption.WebServiceUserName & ":" & cGlobalOptions.GetOption.WebServicePassword, "YOUR_HASH_SALT")
            ' The wss URL points at the PosHandler handler and carries the token, company and
            ' location codes and this terminal's number, location, version, description, master
            ' flag and IP address as query parameters.
            Dim szUrl As String = objInterface.MakeUrl(cInterfaces.cStockLinkInterface.UrlType.eWebSocket, "wss", "PosHandler.ashx?" & cWebSocket.CreateTokenParams(szToken, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.EcrLocation, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.Description, gblOptions.cThisECR.IsMaster, gblOptions.cThisECR.IPAddress, "", ""), cGlobalOptions.GetOption.FileImportServiceURL)
            If szUrl.Length > 0 Then
                UpdateControlText(objLabel, "Setting WebSocket Connection")
                If m_objStockNetWebSocket Is Nothing Then
                    m_objStockNetWebSocket = New cWebSocket("StockNet")
                End If
                ' A changed URL closes the old connection and reconfigures it with a 20 timeout
                ' and keep-alive. An unchanged URL keeps the existing connection.
                If m_objStockNetWebSocket.ConnectionString <> szUrl Then
                    m_objStockNetWebSocket.Close()
                    m_objStockNetWebSocket.ConnectionString = Trim(szUrl)
                    m_objStockNetWebSocket.TimeOut = 20
                    m_objStockNetWebSocket.KeepAlive = True
                End If
                ' Connect is only tried when not already connected, so calling this again on an
                ' open socket is harmless.
                If Not m_objStockNetWebSocket.Connected Then
                    objWebSocketStatus = m_objStockNetWebSocket.Connect(gblOptions.szAppPath, cLog.eLogType.eWebSocket)
                    If Not objWebSocketStatus.m_bError Then
                        UpdateControlText(objLabel, "WebSocket Connected")
                    Else
                        UpdateControlText(objLabel, "WebSocket Error: " & objWebSocketStatus.m_szError)
                    End If
                End If
            Else
                Me.CloseWebSocketConnection()
            End If
        Else
            Me.CloseWebSocketConnection()
        End If

        Return objWebSocketStatus

    End Function

    Private Sub InitAfterTermConfig(ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, Optional ByRef objLabel As Label = Nothing)
        ' Configuration is loaded first; the status, display and connection updates after it run
        ' in this order on every terminal configuration change. At boot (until LoadComplete) the
        ' start has just read the terminal, a new install keeping the new record's settings.
        If Not m_bLoading Then InitConfiguration(False, True, objCurrentClerk, False)
        UpdateBusinessDate()
        UpdateReceiptStatus()
        UpdatePriceLevelStatus(m_ObjJournal, objTrans, True, objCurrentClerk, Me.m_objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
        UpdateIRCLocation()
        UpdateThisTerminal()
        InitRearScreen(objLabel)
        InitLayoutFonts()
        InitStockNetConnection()
        InitWebSocketConnection(objLabel)
        InitProxy()
        ' The next business date check is put 10 seconds ahead of a reload; at boot it stays due, so
        ' a business day that has ended closes before a sale can be rung.
        If Not m_bLoading Then Me.m_objNextBusDateCheck = DateTime.Now.AddSeconds(10)
        StartFiscalEngine(objLabel)
        Try
            ' A failure to set the biometric beep is swallowed so it cannot stop the rest of the
            ' start-up sequence.
            cBioMetric.BeepEnabled = Not gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eDisableBioMetricBeep)
        Catch ex As Exception
        End Try
        ' The flag is cleared before the full config broadcast, so the full broadcast happens
        ' once; later runs only announce that the terminal is online.
        If gblOptions.cThisECR.NeedsFullIRCInit Then
            gblOptions.cThisECR.NeedsFullIRCInit = False
            BroadCastConfigChange()
        Else
            BroadCastOnLineNoReply()
        End If
        InitMasterTerminal(False)
        ' In program mode the program report is run again so it reflects the new configuration.
        If Me.CurrentMode = EngineEnums.eMode.eProgramMode Then
            ProgramReport()
        End If
        ' The keyboard device is opened before TerminalConfigChanged is raised, then stock sync
        ' and the bill manager start last. The bill manager is told whether this is the boot load.
        OpenKeyboardDevice()
        RaiseEvent TerminalConfigChanged(Me, EventArgs.Empty)
        InitPLUStockAdvanced()
        StartBillManager(objLabel, m_bLoading)
    End Sub

    Public Sub CheckTLS12()
        ' The last result is cached in TLSStatus.txt in the application folder. Text that does not
        ' parse goes through StringToInt before being cast to the status enum.
        Dim szStatus As String = cUtilities.ReadFileLine(gblOptions.szAppPath & "TLSStatus.txt")
        gblOptions.eTLS12Status = CType(cUtilities.StringToInt(szStatus), mainModule.eTLSStatus)
        ' A stored invalid result is turned back into not checked, so it is not kept as a final
        ' answer.
        If gblOptions.eTLS12Status = mainModule.eTLSStatus.eInvalid Then
            gblOptions.eTLS12Status = mainModule.eTLSStatus.eNotChecked
        End If
        ' Only a status of 0 starts the check, on a background thread so start-up does not wait
        ' for the network call.
        If gblOptions.eTLS12Status = 0 Then
            Dim objThread As New Threading.Thread(AddressOf CheckTLS12Proc)
            objThread.Start()
        End If
    End Sub

    Private Sub CheckTLS12Proc()
        Try
            ' Re-tests the status in case it changed between CheckTLS12 and the thread starting.
            If gblOptions.eTLS12Status = 0 Then
                Dim objRequest As New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
                EposWebComms.cHttpsCerts.HandleTLS()
                Dim objResult As EposWebComms.cWebRequest.cWebRequestResult
                Dim szUrl As String = "https://tls-v1-2.badssl.com:1012"
                ' A GET to a fixed HTTPS test endpoint after HandleTLS sets up the certificate
                ' handling. A TLS or SSL error is retried once before the result is judged.
                objResult = objRequest.DoGETRequest(szUrl, Nothing, String.Empty, String.Empty)
                If objResult.TLSorSSLError Then
                    objResult = objRequest.DoGETRequest(szUrl, Nothing, String.Empty, String.Empty)
                End If
                ' A timeout leaves the status as it was and only logs it.
                If Not objResult.m_bTimeOut Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebRequest, "TLS12 Status: " & CStr(CInt(objResult.m_eErrorCode)), cLog.SeverityLevel.eInformation)
                    ' An error flagged as a TLS error marks TLS 1.2 invalid, other errors leave
                    ' the status unchanged, and any non-error result marks it valid.
                    If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                        If objResult.m_bTLSError Then
                            gblOptions.eTLS12Status = mainModule.eTLSStatus.eInvalid
                        End If
                    Else
                        gblOptions.eTLS12Status = mainModule.eTLSStatus.eValid
                    End If
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebRequest, "TLS12 Site Status Timeout")
                End If
                ' The status is written back even when unchanged. Exceptions are swallowed so a
                ' failure cannot bring down the background thread.
                cUtilities.WriteToFile(gblOptions.szAppPath & "TLSStatus.txt", CStr(CInt(gblOptions.eTLS12Status)), False)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region



    ''' <summary>
    ''' Loads this terminal's configuration again, as start-up reads it: the terminal record is
    ''' read into the current terminal when bReadTerminal is set; a terminal with no record yet is
    ''' reported as a new install. The terminal configuration screen is shown when asked for, or
    ''' for a new install, and a cancel there is reported.
    ''' </summary>
    Friend Function InitConfiguration(ByVal bShowConfigScreen As Boolean, ByVal bReadTerminal As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal bNewInstall As Boolean) As cInitConfigurationResult
        ' The result starts as a success. bNewInstall is carried over, so a caller can force the
        ' new-install path without reading the terminal.
        Dim objResult As New cInitConfigurationResult
        objResult.m_bResult = True
        objResult.m_bNewInstall = bNewInstall
        If bReadTerminal Then
            Dim objTerminal As New cTerminalConfig
            ' A found record is loaded into cThisECR.
            If objTerminal.Find(String.Empty, True) Then
                objTerminal.LoadEcrRec(gblOptions.szAppPath, gblOptions.cThisECR)
            ElseIf objTerminal.GetLastError.Description.Length > 0 Then
                objResult.m_bResult = False
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "InitConfiguration: " & objTerminal.GetLastError.Description)
            Else
                ' A failed find with no error text means there is no record yet, so this is a new
                ' install.
                objResult.m_bNewInstall = True
            End If
            ' The terminal table is closed on every path through the read.
            objTerminal.Close()
        End If
        If bShowConfigScreen OrElse objResult.m_bNewInstall Then
            Dim objConfig As New frmConfig
            ' The form loads record 0 with an empty key. Any dialog result other than OK counts as
            ' a cancel.
            objConfig.LoadRecord(0, String.Empty)
            objConfig.ShowDialog(m_ObjBaseForm)
            objResult.m_bCancelPressed = (objConfig.DialogResult <> DialogResult.OK)
            objConfig.Dispose()
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Loads an order the Steltronic system posted to this till onto the sale: the held orders
    ''' are listed by reference and time received, and the chosen one's order JSON is decoded and
    ''' its items added through AddJSONItemsToTransaction, as other posted orders are, and shown on the
    ''' journal; an order taken onto the sale is taken off the held orders. A cancel returns an error
    ''' without text.
    ''' </summary>
    Private Function OpenSteltronicOrder_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec,
                                                  ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean,
                                                  ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT
        Dim K As New KEYRETURN_STRUCT
        K.iRetCode = EngineEnums.eNumRetCode.ResultOK
        K.szText = String.Empty
        K.szJournalText = String.Empty
        ' A sale must exist to add the order's items to.
        If objTrans Is Nothing Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = cUsrTxt.NoTransaction
            Return K
        End If
        ' Picking an order needs someone at the screen, so unattended calls are refused.
        If bUnattended Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = cUsrTxt.Txt("Not Allowed Unattended")
            Return K
        End If

        Dim objList As New frmListSelection
        objList.Title = cUsrTxt.Txt("External Orders")
        objList.ShowHeaders = True
        ' The placeholder strings set the widths of the Reference and Received columns.
        objList.AddCol(1, "ReferenceXXXXXXXXXX", cUsrTxt.Txt("Reference"))
        objList.AddCol(2, "ReceivedXXXXXXXX", cUsrTxt.Txt("Received"))
        Dim iOrders As Integer = 0
        Dim objOrders As New EposDatabase.cSteltronicOrdersHead
        ' Held orders are listed in date-received order, using the short date and time format "g".
        objOrders.OrderBy = "DateReceived"
        If objOrders.Find(String.Empty, True) Then
            Do While Not objOrders.EOF
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, objOrders.StringValue("OrderRef"))
                objItem.SetItem(2, 1, objOrders.DateValue("DateReceived").ToString("g"))
                ' The order JSON itself is kept as the item data. The chosen item therefore yields
                ' the JSON directly, and the same JSON is the key used later to delete the held
                ' order.
                objItem.ItemData = objOrders.StringValue("OrderJson")
                objList.AddItem(objItem)
                iOrders += 1
                objOrders.MoveNext()
            Loop
        End If
        objOrders.Close()
        ' With no held orders, an error is returned without showing the list.
        If iOrders = 0 Then
            objList.Dispose()
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = cUsrTxt.Txt("No Orders")
            Return K
        End If
        objList.ShowDialog(m_ObjBaseForm)
        Dim szJson As String = String.Empty
        If objList.DialogResult = DialogResult.OK AndAlso objList.SelectedItem() IsNot Nothing Then szJson = CStr(objList.SelectedItem())
        objList.Dispose()
        ' An empty JSON means cancel or no selection. The error has no text, and
        ' bResetFunctionBarPage is False so the function bar page stays where it was.
        If szJson.Length = 0 Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.bResetFunctionBarPage = False
            Return K
        End If

        Dim objThisEcr As cECRRec = gblOptions.cThisECR
        Dim objOrder As New cPepperRequests.cPosLinkOrder
        ' The JSON is decoded for this terminal and clerk. A decode error returns its message
        ' before the sale is changed.
        Dim objDecode As cPepperRequests.cPosLinkOrder.cDecodePosLinkJSONResult = objOrder.DecodeOrderJSON(szJson, objThisEcr, objCurrentClerk)
        If objDecode.m_bError Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = objDecode.m_szError
            Return K
        End If
        Dim objAdded As cAddJSONItemsToTransactionResult = AddJSONItemsToTransaction(objOrder, gblOptions.szAppPath, objTrans, objCurrentClerk, objThisEcr, objKeyEventArgs, Nothing,
                                                                                     objRearDisplay, objSalesBroadcast, objCCTVDevice, Nothing, cLog.eLogType.eGeneral, False, False, True)
        ' The journal is refilled even when adding items failed, so any items that were added
        ' still show.
        objTrans.FillJournal(objJournal, True, objThisEcr, False, , objRearForm)
        If objAdded.HasError Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = objAdded.m_szError
        ElseIf Not New EposDatabase.cSteltronicOrdersHead().DeleteOrder(gblOptions.szAppPath, szJson) Then
            K.iRetCode = EngineEnums.eNumRetCode.ResultError
            K.szText = cUsrTxt.Txt("Order Not Taken Off")
        End If
        Return K
    End Function
End Class
