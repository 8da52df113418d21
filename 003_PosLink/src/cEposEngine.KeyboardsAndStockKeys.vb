' Exposes the engine's state flags and keyboard controls, routes scanner, window-message and
' key-press input to the opened keyboard-device instance, and rebuilds stock quantities and
' disabled keys on the on-screen keyboards. The barcode, WndProc and key-press handlers all
' forward to m_objKeyboardInstance, which OpenKeyboardDevice passes to cKeyboardInput.OpenInstance
' on the base form's thread. InitDisabledAndStockKeys is the main stock path: it resets the
' keyboards, fills the PluStock table from advanced opening balances or from a stock file fetched
' from the master terminal, and applies an enabled/disabled file from the master. It then walks
' PluStock, disabled Adjustments and disabled PLUs and pushes quantities and disabled state onto
' the keyboards. ProcessingKeyboardInput is a shared flag whose test-and-set goes through a lock
' in SetProcessingKeyboardInput.
Imports System.Xml
Imports PosLink.cEposEngine

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Members"


#End Region

#Region "Properties"

    Public Property RecieptOn() As Boolean
        Get
            Return Me.m_bReceiptOn
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the value the property already holds does nothing, so the link server is
            ' told only about real changes; when there is no link server the flag is still stored
            ' locally.
            If Value <> Me.m_bReceiptOn Then
                Me.m_bReceiptOn = Value

                ' notify bill
                If Me.m_objILinkServer Is Nothing = False Then
                    Me.m_objILinkServer.RecieptOn = Me.m_bReceiptOn
                End If
            End If
        End Set
    End Property

    Public Property PrinterErrorsShown() As Boolean
        Get
            Return Me.m_bPrinterErrorsShown
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bPrinterErrorsShown = Value
        End Set
    End Property

    Public Property InactiveTimerEnabled() As Boolean
        Get
            Return Me.m_bInactiveTimerEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bInactiveTimerEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the flag without taking m_objProcessingKeyboardInputLock;
    ''' SetProcessingKeyboardInput is the locked test-and-set on the same field, and this setter is
    ''' how the flag is put back to False.
    ''' </summary>
    Public Property ProcessingKeyboardInput() As Boolean
        Get
            Return Me.m_bProcessingKeyboardInput
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bProcessingKeyboardInput = Value
        End Set
    End Property

    ' The keyboards that frmBase hands the engine when it is created.
    Public ReadOnly Property MainKeyboard() As CustomControl.KeyboardControl
        Get
            Return Me.m_objMainKeyboard
        End Get
    End Property

    ''' <summary>
    ''' Backed by the keypad field m_ObjKeyPad; the stock reset and ClearAllKeyboards methods below
    ''' never touch this keyboard.
    ''' </summary>
    Public ReadOnly Property NumericKeyboard() As CustomControl.KeyboardControl
        Get
            Return Me.m_ObjKeyPad
        End Get
    End Property

    Public ReadOnly Property QuickServiceKeyboard() As CustomControl.KeyboardControl
        Get
            Return Me.m_ObjQuickServiceKeyboard
        End Get
    End Property

    Public ReadOnly Property FunctionBar() As CustomControl.KeyboardControl
        Get
            Return Me.m_objFunctionBar
        End Get
    End Property

    Public ReadOnly Property JournalControl() As CustomControl.CustomJournal
        Get
            Return Me.m_ObjJournal
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Maps the comms status to one of three modes: 1 is OK with the green LED, 2 is down more than
    ''' 10 minutes with the red LED and True as UpDatePaneBitmap's third argument, 3 is down 10
    ''' minutes or less with the red LED and False. m_iLastInternetCommsMode holds the last mode
    ''' shown, so the pane is redrawn only when the mode changes. Example: down 12 minutes gives
    ''' mode 2; a later OK status gives mode 1 and one redraw; further OK calls redraw nothing.
    ''' </summary>
    Public Sub UpdateInternetComms()

        ' Nothing happens unless the engine is Running and a status object exists; the cached mode
        ' is then left unchanged as well.
        If Me.m_bRunning = True Then
            If gblOptions.objInternetCommsStatus Is Nothing = False Then

                If gblOptions.objInternetCommsStatus.CommsOK = True Then
                    If Me.m_iLastInternetCommsMode <> 1 Then
                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eInternetComms, Me.m_objLEDGreen, False, Me.m_objStatusBarBottom)
                        Me.m_iLastInternetCommsMode = 1
                    End If
                Else
                    ' The test is strictly greater, so a DownTimeMins of exactly 10 still falls
                    ' into mode 3.
                    If gblOptions.objInternetCommsStatus.DownTimeMins > 10 Then
                        If Me.m_iLastInternetCommsMode <> 2 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eInternetComms, Me.m_objLEDRed, True, Me.m_objStatusBarBottom)
                            Me.m_iLastInternetCommsMode = 2
                        End If
                    Else
                        If Me.m_iLastInternetCommsMode <> 3 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eInternetComms, Me.m_objLEDRed, False, Me.m_objStatusBarBottom)
                            Me.m_iLastInternetCommsMode = 3
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A change rebuilds the status bars through InitStatusBars(False, False) so the battery pane
    ''' is added or removed; assigning the same value again causes no rebuild.
    ''' </summary>
    Public Property ShowBatteryIcon() As Boolean
        Get
            Return Me.m_bShowBatteryIcon
        End Get
        Set(ByVal Value As Boolean)
            If Me.m_bShowBatteryIcon <> Value Then
                Me.m_bShowBatteryIcon = Value
                InitStatusBars(False, False)
            End If
        End Set
    End Property

    Public Property ServerConfigRefreshRequired() As Boolean
        Get
            Return Me.m_bServerConfigRefreshRequired
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bServerConfigRefreshRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check, so the caller that raises the count is responsible for
    ''' lowering it again.
    ''' </summary>
    Public Property ProcessingPaymentCount() As Integer
        Get
            Return Me.m_iProcessingPaymentCount
        End Get
        Set(ByVal Value As Integer)
            Me.m_iProcessingPaymentCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Event-handler signature so it can be wired to a resize event; sender and arguments are
    ''' ignored, and the layout is redone with no mode and the current transaction.
    ''' </summary>
    Public Sub ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        SafeDoLayout(EngineEnums.eMode.eNONE, gblOptions.objCurrentTransaction)
    End Sub


    ''' <summary>
    ''' The barcode is fed in as a string ending in a carriage return. It is dropped when no
    ''' keyboard instance exists or the instance is not opened.
    ''' </summary>
    Public Sub HandleOnScanBarCode(ByVal szBarCode As String)
        If m_objKeyboardInstance Is Nothing = False AndAlso m_objKeyboardInstance.InstanceOpened Then
            m_objKeyboardInstance.ProcessString(szBarCode & vbCr)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when an opened keyboard instance reports that it handled the message;
    ''' otherwise False, so the caller can go on processing the message itself.
    ''' </summary>
    Public Function WndProc(ByRef m As System.Windows.Forms.Message) As Boolean
        Dim bHandled As Boolean = False

        If m_objKeyboardInstance Is Nothing = False AndAlso m_objKeyboardInstance.InstanceOpened Then
            bHandled = m_objKeyboardInstance.WndProc(m)
        End If

        Return bHandled
    End Function

    ''' <summary>
    ''' Unlike the barcode and WndProc handlers, this checks only that an instance exists, not that
    ''' it has been opened.
    ''' </summary>
    Public Sub AddKeyboardData(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If m_objKeyboardInstance Is Nothing = False Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    ''' <summary>
    ''' When called off the base form's thread, the method re-invokes itself through the form's
    ''' Invoke, so Open and OpenInstance always run on the form's thread. An exception during that
    ''' invoke goes to DoAssert and the method returns Nothing.
    ''' </summary>
    Public Function OpenKeyboardDevice() As cKeyboardInput.cOpenPortsResult
        Dim objOpenKeyboardResult As cKeyboardInput.cOpenPortsResult = Nothing

        If Me.InvokeRequired Then
            Dim d As New DelegateSafeOpenKeyboardDevice(AddressOf OpenKeyboardDevice)

            Try
                objOpenKeyboardResult = CType(Me.m_ObjBaseForm.Invoke(d), cKeyboardInput.cOpenPortsResult)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try
        Else
            ' Ports are opened from the application path first, then the instance is opened
            ' against the base form; only the result of Open is returned, and the result of
            ' OpenInstance is not looked at.
            objOpenKeyboardResult = cKeyboardInput.Open(gblOptions.szAppPath)
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me.m_ObjBaseForm, Me.m_objKeyboardInstance, False)
        End If

        Return objOpenKeyboardResult
    End Function

    ''' <summary>
    ''' Uses the same thread marshalling as OpenKeyboardDevice, so Close(True) always runs on the
    ''' base form's thread; an invoke failure goes to DoAssert.
    ''' </summary>
    Public Sub CloseKeyboardDevice()
        If Me.InvokeRequired Then
            Dim d As New DelegateSafeCloseKeyboardDevice(AddressOf CloseKeyboardDevice)
            Try
                Me.m_ObjBaseForm.Invoke(d)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try
        Else
            Call cKeyboardInput.Close(True)
        End If

    End Sub

    ''' <summary>
    ''' Resets the function bar type to general, then empties the keys and pages of the function
    ''' bar, main keyboard and quick service keyboard; any of them that is Nothing is skipped.
    ''' </summary>
    Public Sub ClearAllKeyboards()
        m_eCurrentFunctionBarType = EposDatabase.cFunctionBarDet.eFunctionBarTypes.eGENERAL
        If Me.FunctionBar Is Nothing = False Then
            Me.FunctionBar.ClearAllKeys()
            Me.FunctionBar.ClearAllPages()
        End If

        If Me.MainKeyboard Is Nothing = False Then
            Me.MainKeyboard.ClearAllKeys()
            Me.MainKeyboard.ClearAllPages()
        End If

        If Me.QuickServiceKeyboard Is Nothing = False Then
            Me.QuickServiceKeyboard.ClearAllKeys()
            Me.QuickServiceKeyboard.ClearAllPages()
        End If
    End Sub

    ''' <summary>
    ''' Throttled to one web request per 90 minutes through m_iLastWastageReasonCheck. The timestamp
    ''' is updated before the request, so a failed request is not retried until the next window.
    ''' Example: last check at 10:00; a call at 11:00 does nothing and a call at 11:31 fetches. The
    ''' fetched "WREASON" codes are written as wastage reasons, and local wastage reasons the
    ''' service did not return are deleted.
    ''' </summary>
    Private Sub GetWastageReasons()
        Dim bDoCheck As Boolean = False
        If Now > Me.m_iLastWastageReasonCheck.AddMinutes(90) Then
            bDoCheck = True
            Me.m_iLastWastageReasonCheck = Now
        End If

        If bDoCheck = True Then
            Dim objLoyaltyRequests As cPosLinkLoyaltyRequests = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                            EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                                            gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            ' The request object is disposed straight after this single call; only objResult is
            ' used from here on.
            Dim objResult As SoapApis.Loyalty.GetCodesResult = objLoyaltyRequests.GetCodes("WREASON")
            objLoyaltyRequests.Dispose()

            Dim objReasonCodes As New EposDatabase.cReasonCodes
            ' Keyed by reason number, so each existing wastage reason appears once; every entry
            ' left in it after the update loop is deleted.
            Dim objExistingReasonCodes As Hashtable = New Hashtable

            If objReasonCodes.Open("Select * From ReasonCodes Where ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.eWASTAGE, False) Then
                While objReasonCodes.EOF = False
                    If objExistingReasonCodes.ContainsKey(objReasonCodes.LongValue("ReasonNo")) = False Then
                        objExistingReasonCodes.Add(objReasonCodes.LongValue("ReasonNo"), objReasonCodes.LongValue("ReasonNo"))
                    End If
                    objReasonCodes.MoveNext()
                End While
            End If
            objReasonCodes.Close()

            ' The local table is synced only on an OK result with a code array; a Nothing result,
            ' an error status or a Nothing array leaves every existing wastage reason untouched.
            If objResult Is Nothing = False Then
                If objResult.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.NumErrOK Then
                    If objResult.m_arrCodes Is Nothing = False Then
                        For Each objItem As SoapApis.Loyalty.CodesRec In objResult.m_arrCodes
                            If objItem Is Nothing = False AndAlso objItem.m_szCode Is Nothing = False Then
                                ' Codes whose converted number is zero or less are skipped. A code
                                ' whose UpdateReason call returns False stays in the set and is
                                ' therefore deleted below.
                                Dim lReasonNo As Long = EposDatabase.cUtilities.StringToLong(objItem.m_szCode)
                                If lReasonNo > 0 Then
                                    If objReasonCodes.UpdateReason(EposDatabase.cReasonCodes.eReasonCodes.eWASTAGE, lReasonNo, objItem.m_szTranslation, False) Then
                                        If objExistingReasonCodes.ContainsKey(lReasonNo) = True Then
                                            objExistingReasonCodes.Remove(lReasonNo)
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' An empty but non-Nothing code array skips the loop above, so every
                        ' existing wastage reason is deleted here.
                        If objExistingReasonCodes.Count > 0 Then
                            ' Delete any reasons codes not returned in XML
                            For Each lReasonNo As Long In objExistingReasonCodes.Values
                                objReasonCodes.DeleteReason(EposDatabase.cReasonCodes.eReasonCodes.eWASTAGE, lReasonNo)
                            Next
                            objExistingReasonCodes.Clear()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears disabled keys and, when asked, stock quantities on one keyboard, and repaints only
    ''' when ClearDisabledKeys reports a change, so clearing quantities alone does not trigger
    ''' SafeInvalidate here. Exceptions are swallowed, so one failing keyboard does not stop
    ''' ClearAllStockKeys from resetting the others.
    ''' </summary>
    Private Shared Sub ResetKeyboardStock(ByVal objKeyboard As CustomControl.KeyboardControl, ByVal bResetQty As Boolean)

        If objKeyboard Is Nothing = False Then
            Try
                Dim bInvalidate As Boolean = objKeyboard.ClearDisabledKeys()

                If bResetQty Then
                    objKeyboard.ClearStockQtys()
                End If

                If bInvalidate = True Then
                    objKeyboard.SafeInvalidate()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Covers the main keyboard, function bar and quick service keyboard; the numeric keypad is not
    ''' reset.
    ''' </summary>
    Private Sub ClearAllStockKeys(ByVal bResetQty As Boolean)

        ResetKeyboardStock(Me.m_objMainKeyboard, bResetQty)
        ResetKeyboardStock(Me.m_objFunctionBar, bResetQty)
        ResetKeyboardStock(Me.m_ObjQuickServiceKeyboard, bResetQty)
    End Sub

    ''' <summary>
    ''' The file lists the items to disable; all PLUs and adjustments are enabled first, so anything
    ''' not listed ends up enabled. Example: "1,250" disables PLU 250, "2,7" disables adjustment 7
    ''' and "3,5" is ignored. The file is deleted afterwards even when no reader could be opened, in
    ''' which case the flags are left as they were.
    ''' </summary>
    Private Sub ReadSalesItemEnabledFile(ByVal szFileName As String, ByVal objlabel As Label)
        'Reads Plu and Adjustments Enabled/Disabled  file sent from the Master

        If EposDatabase.cUtilities.FileExists(szFileName) = False Then Exit Sub
        UpdateControlText(objlabel, "Reading Enable/Disabled Items")

        Dim szData As String
        Dim objStreamReader As System.IO.StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
        Dim objPlu As New EposDatabase.cPlu
        Dim objAdjustments As New EposDatabase.cAdjustments

        If objStreamReader Is Nothing = False Then
            ' The reset runs only once the reader is open, so the file replaces the previous
            ' disabled set instead of adding to it.
            objPlu.Execute("UPDATE PLUS SET PluDisabled=0", True)
            objAdjustments.Execute("UPDATE Adjustments SET Disabled=0", True)

            Do
                Try
                    ' A read error is treated as end of file; the lines already applied stay
                    ' applied.
                    szData = objStreamReader.ReadLine()
                Catch ex As Exception
                    szData = Nothing
                End Try

                If szData Is Nothing Then Exit Do

                ' Each line must hold at least two comma-separated fields: a numeric type and a
                ' numeric number. A line with a missing or non-numeric field is skipped.
                ' Types other than 1 and 2 are ignored.
                Dim arrItems() As String = szData.Split(","c)
                Dim iType As Integer
                Dim lNo As Long
                Try
                    ' Only the first two fields are read, so "1,250,x" still disables PLU 250.
                    iType = CInt(arrItems(0))
                    lNo = CLng(arrItems(1))
                Catch ex As Exception
                    Continue Do
                End Try

                Select Case iType
                    Case 1 'PLUs
                        objPlu.Execute("UPDATE PLUS SET PluDisabled=1 WHERE PluNo=" & lNo, True)
                    Case 2 'Adjustments
                        objAdjustments.Execute("UPDATE Adjustments SET Disabled=1 WHERE AdjustmentNo=" & lNo, True)
                End Select
            Loop
        End If

        EposDatabase.cUtilities.CloseStreamReader(objStreamReader)
        Call EposDatabase.cUtilities.DeleteFile(szFileName)

    End Sub

    ''' <summary>
    ''' Each line is decoded into a cPluStockRec. The first record for a KEY wins and later
    ''' duplicates are dropped. The file is deleted once it has been read, and the PluStock table is
    ''' replaced only if at least one record was read. Records are written in hashtable order, not
    ''' file order.
    ''' </summary>
    Private Sub ReadPluStockFile(ByVal szFileName As String, ByVal objlabel As Label)
        'Reads Plu Stock file sent from the Master and save into DB
        Dim objHashtable As Hashtable
        Dim objPluStockRec As EposDatabase.cPluStockRec
        Dim szReadLine As String
        Dim objStreamReader As System.IO.StreamReader

        If EposDatabase.cUtilities.FileExists(szFileName) = False Then Exit Sub

        objHashtable = New Hashtable

        UpdateControlText(objlabel, "Reading Plu Stock")
        objStreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)

        If objStreamReader Is Nothing = False Then
            Do
                Try
                    szReadLine = objStreamReader.ReadLine()
                Catch ex As Exception
                    szReadLine = Nothing
                End Try

                If szReadLine Is Nothing Then Exit Do

                objPluStockRec = New EposDatabase.cPluStockRec
                objPluStockRec.DecodeFileString(szReadLine)

                If objHashtable.ContainsKey(objPluStockRec.KEY) = False Then
                    objHashtable.Add(objPluStockRec.KEY, objPluStockRec)
                End If
            Loop
        End If

        EposDatabase.cUtilities.CloseStreamReader(objStreamReader)
        Call EposDatabase.cUtilities.DeleteFile(szFileName)

        ' An empty file leaves the existing PluStock rows in place rather than wiping the table.
        If objHashtable Is Nothing = False AndAlso objHashtable.Count > 0 Then
            Dim objPluStock As New EposDatabase.cPluStock
            'clear buff stock file
            objPluStock.DeleteALL(String.Empty)

            Dim objDictItem As DictionaryEntry
            Dim objEnumerator As System.Collections.IDictionaryEnumerator = objHashtable.GetEnumerator
            While objEnumerator.MoveNext
                objDictItem = CType(objEnumerator.Current, DictionaryEntry)
                objPluStockRec = CType(objDictItem.Value, EposDatabase.cPluStockRec)

                ' Stock may have alreday been loaded in query
                objPluStock.UpdateDatabase(objPluStockRec)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Resets the keyboards' disabled keys and quantities, then builds PluStock and the disabled
    ''' flags in one of two ways, chosen by the advanced-balances flag. Both ways finish by pushing
    ''' each PluStock row and each disabled adjustment and PLU onto the keyboards. Disabled PLUs
    ''' that belong to a count-down group are applied to the group key rather than to the PLU.
    ''' </summary>
    Public Sub InitDisabledAndStockKeys(ByVal szAppPath As String, ByVal bCommToTill As Boolean, ByRef objlabel As Label)

        Dim objPlu As New EposDatabase.cPlu
        Dim objPluStock As New EposDatabase.cPluStock
        Dim objAdjustments As New EposDatabase.cAdjustments

        UpdateControlText(objlabel, "Initializing PLU Stock")
        ClearAllStockKeys(True)

        Dim bAnswer As Boolean = False
        ' Both file paths come from gblOptions.szAppPath rather than from the szAppPath parameter.
        Dim szPluStockFile As String = gblOptions.szAppPath & "PluStock.txt"
        Dim szSalesItemEnabledFile As String = gblOptions.szAppPath & "SalesItemEnabled.txt"

        'clear files
        EposDatabase.cUtilities.DeleteFile(szPluStockFile)
        ' Leftover files are deleted first, so a stale copy from an earlier run is never read when
        ' the download fails.
        EposDatabase.cUtilities.DeleteFile(szSalesItemEnabledFile)

        'Getthing Alternatives Store
        Dim iAlternativeStore As Integer = 0
        ' With alternative stores enabled, the master is looked up by this terminal's location;
        ' otherwise location 0 is used.
        If EposDatabase.cGlobalOptions.GetOption.EnabledAlternativeStore = True Then iAlternativeStore = gblOptions.cThisECR.EcrLocation

        ' In this branch balances come from the tracking service for the business date, and only
        ' the enabled/disabled file is fetched from the master.
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.psr_useadvancedbalancesOn) = True Then
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eSTOCK, "In InitDisabledAndStockKeys Advanced bCommToTill:" & bCommToTill)

            Dim objTracking As New cTracking
            Dim objResult As EposComms.cTCPClient2.cGetAdvancedPLUOpeningBalances = objTracking.GetAdvancedPLUOpeningBalances(gblOptions.cThisECR.BusinessDate, _
                                                                                                                              Nothing, gblOptions.cThisECR, True, gblOptions.szAppPath)
            ' PluStock is cleared and refilled only when the tracking call reports no error; on
            ' error the old rows are kept, and Disconnect still runs.
            If objResult.m_bError = False Then
                objPluStock.DeleteALL()
                If objResult.m_arrItems Is Nothing = False Then
                    For Each objItem As EposDatabase.cPluStockQtyBalance.cPluStockQtyBalanceRec In objResult.m_arrItems
                        Dim iCountDownGroupNo As Long = EposDatabase.cPLUCountDownGroupsDet.FindGroupForPLU(objItem.m_lPluNo)
                        Dim eCountDownType As CustomControl.KeyboardControl.eNumCountDownType
                        Dim lPluNo As Long

                        ' Example: PLU 120 in count-down group 4 is stored as row (4, eCDGROUP,
                        ' its total balance); a PLU in no group is stored under its own number as
                        ' ePLU.
                        If iCountDownGroupNo > 0 Then
                            eCountDownType = CustomControl.KeyboardControl.eNumCountDownType.eCDGROUP
                            lPluNo = iCountDownGroupNo
                        Else
                            eCountDownType = CustomControl.KeyboardControl.eNumCountDownType.ePLU
                            lPluNo = objItem.m_lPluNo
                        End If
                        objPluStock.AddRec(lPluNo, eCountDownType, objItem.TotalBalance, True)
                    Next
                End If
            End If
            objTracking.Disconnect()

            'Getting the stock file from master
            If bCommToTill AndAlso gblOptions.cThisECR.IsMaster = False Then
                Dim objTCPClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                Dim objECRRec As EposDatabase.cECRRec = New EposDatabase.cIRCFile().FindMasterTerminal(iAlternativeStore)
                Dim bAnswer1 As Boolean

                If objECRRec Is Nothing = False Then
                    UpdateControlText(objlabel, "Initializing Plu Stock " & objECRRec.FormattedDescriptionWithNo)
                    If objTCPClient.Connect(objECRRec) Then
                        bAnswer1 = objTCPClient.GetSalesItemEnabled(szSalesItemEnabledFile)
                        objTCPClient.Disconnect()

                        ' The file is read only when the download reported success; otherwise the
                        ' PLU and adjustment flags keep their current values.
                        If bAnswer1 Then Call ReadSalesItemEnabledFile(szSalesItemEnabledFile, objlabel)
                    End If
                End If
            End If

            Dim objPluStockRec As New EposDatabase.cPluStockRec
            ' Rows are applied in PluNo, CountDownType order, after PluStock has been filled by
            ' the steps above.
            If objPluStock.Open("Select * From PluStock Order By PluNo,CountDownType") Then
                While objPluStock.EOF = False
                    objPluStockRec.InitFromDatabase(objPluStock)

                    SetKeyboardStockQtys(szAppPath, EposDatabase.cLog.eLogType.eSTOCK, _
                                         objPluStockRec, False)

                    objPluStock.MoveNext()
                End While
            End If
            objPluStock.Close()

            If objAdjustments.Open("Select * From Adjustments Where Disabled=1") Then
                While objAdjustments.EOF = False
                    InitDisabledKeyboardKeys(CustomControl.KeyboardControl.eNumCountDownType.eADJUSTMENT, _
                                             objAdjustments.LongValue("AdjustmentNo"), False, True, EposDatabase.cLog.eLogType.eSTOCK, "InitDisabledAndStockKeys")
                    objAdjustments.MoveNext()
                End While
            End If
            objAdjustments.Close()

            ' Uses the same group mapping as the balances above, so a disabled PLU in a group
            ' disables the group's key.
            If objPlu.Find("PluDisabled=1") Then
                While objPlu.EOF = False
                    'Disabled PLU are moved to CountDown Group, if any
                    Dim iCountDownGroupNo As Long = EposDatabase.cPLUCountDownGroupsDet.FindGroupForPLU(objPlu.LongValue("PluNo"))
                    Dim eCountDownType As CustomControl.KeyboardControl.eNumCountDownType
                    Dim lPluNo As Long

                    If iCountDownGroupNo > 0 Then
                        eCountDownType = CustomControl.KeyboardControl.eNumCountDownType.eCDGROUP
                        lPluNo = iCountDownGroupNo
                    Else
                        eCountDownType = CustomControl.KeyboardControl.eNumCountDownType.ePLU
                        lPluNo = objPlu.LongValue("PluNo")
                    End If
                    InitDisabledKeyboardKeys(eCountDownType, lPluNo, False, True, EposDatabase.cLog.eLogType.eSTOCK, "InitDisabledAndStockKeys")

                    objPlu.MoveNext()
                End While
            End If
            objPlu.Close()
        Else

            'Getting the stock file from master
            If bCommToTill AndAlso gblOptions.cThisECR.IsMaster = False Then
                Dim objTCPClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                Dim objECRRec As EposDatabase.cECRRec = New EposDatabase.cIRCFile().FindMasterTerminal(iAlternativeStore)

                If objECRRec Is Nothing = False Then
                    UpdateControlText(objlabel, "Initializing Plu Stock " & objECRRec.FormattedDescriptionWithNo)
                    If objTCPClient.Connect(objECRRec) Then
                        bAnswer = objTCPClient.GetPluStock(szPluStockFile)
                        Dim bAnwer1 As Boolean = objTCPClient.GetSalesItemEnabled(szSalesItemEnabledFile)
                        objTCPClient.Disconnect()

                        If bAnswer Then Call ReadPluStockFile(szPluStockFile, objlabel)
                        ' The enabled/disabled file is applied only when the stock download also
                        ' succeeded, and only after ReadPluStockFile has replaced PluStock.
                        If bAnswer AndAlso bAnwer1 Then Call ReadSalesItemEnabledFile(szSalesItemEnabledFile, objlabel)
                    End If
                End If
            End If

            Dim objPluStockRec As New EposDatabase.cPluStockRec
            ' When no master was reached, these loops apply whatever PluStock rows and disabled
            ' flags are already stored locally.
            If objPluStock.Open("Select * From PluStock Order By PluNo,CountDownType") Then
                While objPluStock.EOF = False
                    objPluStockRec.InitFromDatabase(objPluStock)

                    SetKeyboardStockQtys(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eSTOCK, _
                                         objPluStockRec, False)

                    objPluStock.MoveNext()
                End While
            End If
            objPluStock.Close()

            If objAdjustments.Open("Select * From Adjustments Where Disabled=1") Then
                While objAdjustments.EOF = False
                    Dim eCountDownType As EposDatabase.cPluStockRec.eNumCountDownType = EposDatabase.cPluStockRec.eNumCountDownType.eADJUSTMENT
                    Dim lKeyNo As Long = objAdjustments.LongValue("AdjustmentNo")

                    InitDisabledKeyboardKeys(eCountDownType, lKeyNo, False, True, EposDatabase.cLog.eLogType.eSTOCK, "InitDisabledAndStockKeys")

                    objAdjustments.MoveNext()
                End While
            End If
            objAdjustments.Close()

            If objPlu.Find("PluDisabled=1") Then
                While objPlu.EOF = False
                    Dim eCountDownType As EposDatabase.cPluStockRec.eNumCountDownType
                    Dim lKeyNo As Long

                    'Disabled PLU are moved to CountDown Group, if any
                    Dim iCountDownGroupNo As Long = EposDatabase.cPLUCountDownGroupsDet.FindGroupForPLU(objPlu.LongValue("PluNo"))
                    If iCountDownGroupNo > 0 Then
                        eCountDownType = EposDatabase.cPluStockRec.eNumCountDownType.eCDGROUP
                        lKeyNo = iCountDownGroupNo
                    Else
                        eCountDownType = EposDatabase.cPluStockRec.eNumCountDownType.ePLU
                        lKeyNo = objPlu.LongValue("PluNo")
                    End If
                    InitDisabledKeyboardKeys(eCountDownType, lKeyNo, False, True, EposDatabase.cLog.eLogType.eSTOCK, "InitDisabledAndStockKeys")
                    objPlu.MoveNext()
                End While
            End If
            objPlu.Close()
        End If
    End Sub

    ''' <summary>
    ''' The setter stores only a changed value and has no other effect; UpdateInternetComms does
    ''' nothing while this is False.
    ''' </summary>
    Public Property Running() As Boolean
        Get
            Return Me.m_bRunning
        End Get
        Set(ByVal Value As Boolean)
            If Me.m_bRunning <> Value Then
                Me.m_bRunning = Value
            End If
        End Set
    End Property


#End Region


    ''' <summary>
    ''' Marks keyboard input as being processed. Returns False, and changes nothing, when input is
    ''' already being processed; the caller clears ProcessingKeyboardInput when it is done.
    ''' </summary>
    Private Function SetProcessingKeyboardInput() As Boolean
        ' The lock makes the test and the set one step, so two threads calling at once cannot both
        ' get True.
        SyncLock m_objProcessingKeyboardInputLock
            If m_bProcessingKeyboardInput Then Return False
            m_bProcessingKeyboardInput = True
            Return True
        End SyncLock
    End Function
End Class
