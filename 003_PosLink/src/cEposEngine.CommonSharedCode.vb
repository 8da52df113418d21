' Handles shared engine routines for network presence, keyboard and function-bar refresh,
' inactivity checks, disk-space warnings, table-plan entry and kiosk voids, plus the
' thread-marshalled styling of the journal, keyboards, function bar and table-plan key.
' RefreshKeyboards acts on the ReInitKeybaord and ReInitFunctionBar flags. It rebuilds only the
' controls of the current mode and clears each flag it acts on, so a flag set in one mode may be
' cleared in another. Each Safe...LayoutFonts routine checks whether its control needs a UI-thread
' call and, if so, re-invokes itself there through a matching delegate. The journal's HeaderSize
' is shared state: in kiosk mode the main-keyboard routine sets it to 60, the journal routine
' resets 60 to 0 outside kiosk mode, and the other controls copy whatever value it holds when they
' are styled.
Imports System.Drawing
Imports System.Threading
Imports CustomControl
Imports System.Collections
Imports System.Security
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposComms
Imports EposComms.cFTPDownloader
Imports Microsoft.VisualBasic.FileIO
Imports EposDatabase.GenericSortClass
Imports Microsoft.VisualBasic.CompilerServices
Imports EposDatabase.KioskConfirmation.clsRequestPayload.clsTill
Partial Public Class cEposEngine
   Inherits cEngineBase

#Region "Common Shared Code"
#Region "Variables"

   Private Const BUSDATECHECK_SECONDS As Integer = 60


#End Region

   ''' <summary>
   ''' Finds which terminals are reachable by UDP broadcast and shows the count on objlabel. Returns
   ''' ResultOK unless a duplicate licence is reported, in which case it returns AppKill so the
   ''' caller can stop the application. Each replying terminal is counted once, and this terminal is
   ''' always counted as well.
   ''' </summary>
   Public Function BroadCastOnLine(ByRef objlabel As System.Windows.Forms.Label) As KEYRETURN_STRUCT

      Dim objKeyRet As New KEYRETURN_STRUCT
      objKeyRet.szText = String.Empty
      objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK

      Dim objIRCTBL As New cIRCFile
      Dim objTerminalCfgTB As New cTerminalConfig
      Dim bresponse As Boolean = False
      Dim objUDPSender As cUDPSender = Nothing
      ' Clears the online flag of every IRC row before the broadcast, then SetThisTerminalInIRC
      ' runs for this terminal.
      objIRCTBL.Execute("UPDATE IRC SET EcrOnline = 0", True)

      SetThisTerminalInIRC()

      objUDPSender = New cUDPSender(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.BroadCast, String.Empty, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EnableDebug) = True, 11000, 12000)
      ' The handler is attached before RunJob so replies that arrive during the job reach
      ' m_UDPServer_DataRecieved. It is detached further down so it is not left attached to the
      ' discarded sender.
      AddHandler objUDPSender.DataRecieved, AddressOf m_UDPServer_DataRecieved
      bresponse = objUDPSender.RunJob(Nothing)
      Dim hshRecievedECR As New Hashtable
      If objUDPSender.ReplyData IsNot Nothing Then
         Dim objReply As cUDPDataBuffer2 = Nothing
         ' Keeps only the first reply from each FromEcr. For example, replies from ECRs 2, 2 and 3
         ' produce two entries.
         For Each objreply In objUDPSender.ReplyData
            If hshRecievedECR.ContainsKey(objreply.FromEcr) = False Then
               hshRecievedECR.Add(objreply.FromEcr, objreply)
            End If
         Next
      End If
      ' Adds this terminal with a Nothing value so the displayed count includes it. With replies
      ' from ECRs 2, 2 and 3 and this terminal as 1, the label shows 3.
      If hshRecievedECR.ContainsKey(gblOptions.cThisECR.EcrNo) = False Then
         hshRecievedECR.Add(gblOptions.cThisECR.EcrNo, Nothing)
      End If
      If objUDPSender IsNot Nothing Then
         ' When RunJob reports failure, the label shows the failure text instead of a count, even
         ' though the table still holds this terminal.
         If bresponse Then
            UpdateControlText(objlabel, hshRecievedECR.Count & " " & cUsrTxt.Txt("Terminals OnLine"))
         Else
            UpdateControlText(objlabel, cUsrTxt.Txt("Failed To Receive Any Response"))
         End If
         Thread.Sleep(500)
         objUDPSender.CloseSocket()
         ' A duplicate terminal number only raises a 30-second popup and the return code is not
         ' changed. A duplicate licence raises a popup and also sets AppKill.
         If objUDPSender.SameTerminalOnNetwork > 0 Then
            SafeShowMsgBox(cUsrTxt.Txt("Duplicate Terminals"), cUsrTxt.Txt("Duplicate Terminal On Network") & " " & objUDPSender.SameTerminalOnNetwork, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
         End If
         If objUDPSender.SameLicenceOnNetwork > 0 Then
            SafeShowMsgBox(cUsrTxt.Txt("Duplicate License"), cUsrTxt.Txt("Duplicate License On Network") & " " & objUDPSender.SameLicenceOnNetwork, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            objKeyRet.iRetCode = EngineEnums.eNumRetCode.AppKill
         End If
      End If
      If objUDPSender IsNot Nothing Then
         RemoveHandler objUDPSender.DataRecieved, AddressOf m_UDPServer_DataRecieved
         objUDPSender = Nothing
      End If
      Return objKeyRet
   End Function

   ' so if/when the device resumes from sleep we know to reinit the keyboards.
   Public Sub RefreshKeyboards(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction)

      ' Only the listed modes are handled; in any other mode both flags stay as they are. In menu
      ' mode ReInitKeybaord is cleared only when a main-menu keyboard is configured
      ' (MainMenuKeyboard > 0); otherwise it stays set for a later call.
      Select Case CurrentMode

         Case EngineEnums.eMode.eMenu
            If gblOptions.cThisECR.MainMenuKeyboard > 0 AndAlso ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitMainMenuKeyboard(True)
               ReInitKeybaord = False
            End If

         Case EngineEnums.eMode.eSalesMode
            If ReInitKeybaord Then
               ' The keyboard is rebuilt at its current level and page, so the operator stays
               ' where they were. Level 0 or no keyboard means no main-keyboard rebuild.
               If MainKeyboard IsNot Nothing AndAlso MainKeyboard.KeyboardLevel > 0 Then
                  UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
                  SafeInitMainKeyboard(MainKeyboard.KeyboardLevel, True, False, False, objTrans, MainKeyboard.CurrentPage)
               End If

               If QuickServiceKeyboard IsNot Nothing Then
                  If gblOptions.cThisECR IsNot Nothing Then
                     If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.StandardPOS Then
                        ' The quick-service keyboard is rebuilt only on a StandardPOS terminal
                        ' while it shows its top keyboard. A deeper level is left as it is.
                        If QuickServiceKeyboard.KeyboardLevel = gblOptions.cThisECR.QuickServiceTopKeyboard Then
                           UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
                           SafeInitQuickServiceKeyboard()
                        End If
                     End If
                  End If
               End If

               ' Cleared in sales mode even if neither keyboard qualified for a rebuild above.
               ReInitKeybaord = False
            End If

            If ReInitFunctionBar Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.Sales, True, objTrans, False)
               ReInitFunctionBar = False
            End If

         ' Both table-plan modes, signed on and signed off, rebuild the same TablePlan function
         ' bar.
         Case EngineEnums.eMode.eTablePlan
            If ReInitFunctionBar Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.TablePlan, True, objTrans, False)
               ReInitFunctionBar = False
            End If
         Case EngineEnums.eMode.eTablePlanSignedOff
            If ReInitFunctionBar Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.TablePlan, True, objTrans, False)
               ReInitFunctionBar = False
            End If
         Case EngineEnums.eMode.eProgramMode
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitProgramKeyboard(True)
               ReInitKeybaord = False
            End If

         Case EngineEnums.eMode.eReportMode
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitReportsKeyboard(True)
               ReInitKeybaord = False
            End If

         Case EngineEnums.eMode.ePaymentScreen
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
               ReInitKeybaord = False
            End If
         Case EngineEnums.eMode.eAdjustmentRewards
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitAdjustmentRewardsKeyboard(objJournal, True, False, objTrans)
               ReInitKeybaord = False
            End If
         Case EngineEnums.eMode.eEmployeeRewards
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitEmployeeRewardsKeyboard(objJournal, True, False, objTrans)
               ReInitKeybaord = False
            End If
         Case EngineEnums.eMode.eShowAdjustments
            If ReInitKeybaord Then
               UnhandledExceptionManager.AddCustomTrace("In RefreshKeyboards Mode: " & CStr(CurrentMode))
               SafeInitShowAdjustmentsKeyboard(objJournal, True, False, objTrans)
               ReInitKeybaord = False
            End If
      End Select

   End Sub
   ''' <summary>
   ''' True when the current mode may be left through the inactivity timeout. The payment screen
   ''' qualifies only when no main media is set on the current transaction. The checks after the
   ''' Select override any mode to False.
   ''' </summary>
   Public ReadOnly Property CanInactiveTime As Boolean
      Get
         Dim bRet As Boolean = False
         Select Case CurrentMode
            Case EngineEnums.eMode.eMenu
               bRet = True
            Case EngineEnums.eMode.eSalesMode
               bRet = True
            Case EngineEnums.eMode.eTablePlanSignedOff
               bRet = True
            Case EngineEnums.eMode.eTablePlan
               bRet = True
            Case EngineEnums.eMode.eProgramMode
               bRet = True
            Case EngineEnums.eMode.eReportMode
               bRet = True
            Case EngineEnums.eMode.ePaymentScreen
               If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.MainMediaNo = 0 Then ' as /Detail may not timeout.
                  bRet = True
               End If
         End Select
         ' An unfinished condiment entry blocks the timeout, because MainPluKey is non-empty while
         ' a condiment is being built.
         If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.ActiveCondiment.MainPluKey <> String.Empty Then
            bRet = False
         End If
         ' Any payment still being processed, or an open program or split-bill form, also blocks
         ' the timeout. For example, sales mode with a split-bill form open returns False.
         If ProcessingPaymentCount > 0 Then
            bRet = False
         End If
         If m_objCurrentProgForm IsNot Nothing Then
            bRet = False
         End If
         If m_objCurrentSplitBillForm IsNot Nothing Then
            bRet = False
         End If
         Return bRet
      End Get
   End Property

   ''' <summary>
   ''' iMb is a threshold in megabytes. If the native free-space query reports an error, nothing is
   ''' logged or shown. For example, with iMb 500 and 320 MB free, a warning is logged and a
   ''' 20-second popup is shown.
   ''' </summary>
   Public Sub CheckFreeDiskSpace(ByVal iMb As Integer)
      Dim disksize As NativeMethods.FreeDiskSpaceMBResult
      disksize = NativeMethods.FreeDiskSpaceMB(gblOptions.szAppPath)
      If disksize.m_bError = False Then
         If disksize.m_dFreeMB < iMb Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.TraceLog, "Disk Space Below " & iMb & "mb", cLog.SeverityLevel.Warning)
            SafeShowMsgBox("Warning", "Disk Space Below " & iMb & "mb", 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
         End If
      End If
   End Sub

   Public Sub ShowTablePlan(ByVal iLevel As Integer, bLoggedOffMode As Boolean, ByRef objTrans As cTransaction)
      ' The previous mode is saved so SafeDoLayout can lay out the screen knowing which mode it is
      ' leaving.
      Dim eLastMode As EngineEnums.eMode = CurrentMode
      If bLoggedOffMode Then
         CurrentMode = EngineEnums.eMode.eTablePlanSignedOff
      Else
         CurrentMode = EngineEnums.eMode.eTablePlan
      End If
      ' A level of 0, or a missing table plan, leaves the plan on its current level and data mode.
      If iLevel > 0 AndAlso m_objTablePlan IsNot Nothing Then
         m_objTablePlan.ShowDataMode = CustomControl.TablePlan.eShowDataMode.TablePlan
         m_objTablePlan.CurrentLevel = iLevel
      End If
      ' Table info display is applied only when the global option is not Off; otherwise the
      ' existing display mode is kept.
      If cGlobalOptions.GetOption.ShowTableInfo <> cShowTableInfo.eMode.Off Then
         SetShowTableInfoMode(cGlobalOptions.GetOption.ShowTableInfo)
      End If
      SafeDoLayout(eLastMode, objTrans)
   End Sub

   ''' <summary>
   ''' Only the payment screen is left here, through ExitCurrentMode; in every other mode this call
   ''' does nothing.
   ''' </summary>
   Public Sub StartInactiveLogoff(ByRef objTrans As cTransaction)
      If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
         ExitCurrentMode(objTrans)
      End If
   End Sub

   Public Sub VoidkioskTransaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                      ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean,
                                         ByVal bFromMacro As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec)
      ' Does nothing without a transaction. A transaction with items is voided; an empty one goes
      ' straight to an AutoCashier LogonLogoff, tagged with "VoidkioskTransaction" as its caller
      ' name.
      If objTrans IsNot Nothing Then
         If objTrans.TotalItemsCount(False, True) > 0 Then
            VoidTransaction_Function(objJournal, objTrans, Nothing, objFromKeyboard, objCurrentClerk, objKeyEventArgs, False, m_objRearForm, bFromMacro, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
         Else
            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.AutoCashier, False, False, True, True, True, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "VoidkioskTransaction", objThisEcr, False)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Request flag for a keyboard rebuild; RefreshKeyboards reads it and clears it once the current
   ''' mode has acted on it.
   ''' </summary>
   Public Property ReInitKeybaord As Boolean
      Get
         Return m_bReInitKeybaord
      End Get
      Set(value As Boolean)
         m_bReInitKeybaord = value
      End Set
   End Property

   ''' <summary>
   ''' Request flag for a function-bar rebuild, read and cleared by the sales and table-plan
   ''' branches of RefreshKeyboards.
   ''' </summary>
   Public Property ReInitFunctionBar As Boolean
      Get
         Return m_bReInitfunctionBar
      End Get
      Set(value As Boolean)
         m_bReInitfunctionBar = value
      End Set
   End Property

   Public Property RestoringProgram As Boolean
      Get
         Return m_bRestoringProgram
      End Get
      Set(value As Boolean)
         m_bRestoringProgram = value
      End Set
   End Property

   Public Property ReInitTablePan As Boolean
      Get
         Return m_bReInitTablePan
      End Get
      Set(value As Boolean)
         m_bReInitTablePan = value
      End Set
   End Property
   ''' <summary>
   ''' The terminal's own key gap wins; 0 means not set, so the global key gap is used. For example,
   ''' a terminal value of 0 with a global value of 4 gives 4. Used as the journal's border gap.
   ''' </summary>
   Private ReadOnly Property KeyGap As Integer
      Get
         Dim iRet As Integer = gblOptions.cThisECR.KeyGap
         If iRet = 0 Then
            iRet = cGlobalOptions.GetOption.KeyGap
         End If
         Return iRet
      End Get
   End Property
#Region "Thread Safe Invokes"
   ''' <summary>
   ''' Applies the theme, colours, fonts and translated captions to the journal. If called off the
   ''' journal's UI thread, it re-invokes itself there, and any exception from that Invoke goes to
   ''' DoAssert.
   ''' </summary>
   Public Sub SafeInitJournalLayoutFonts()
      If m_ObjJournal Is Nothing Then Exit Sub

      If m_ObjJournal.InvokeRequired Then
         Dim d As New DelegateSafeInitJournalLayoutFonts(AddressOf SafeInitJournalLayoutFonts)
         Try
            m_ObjJournal.Invoke(d)
         Catch ex As Exception

            DoAssert(ex)
         End Try
      Else

         If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskPOS Then
            m_ObjJournal.KioskMode = True
         Else
            m_ObjJournal.KioskMode = False
            ' 60 is the header size the main-keyboard routine sets in kiosk mode. Resetting only
            ' that value lets a terminal leaving kiosk mode drop the kiosk header while keeping
            ' any other configured size.
            If m_ObjJournal.HeaderSize = 60 Then
               m_ObjJournal.HeaderSize = 0
            End If
         End If

         ' Small devices skip the font, caption and border-gap setup below, but still receive the
         ' colours and theme.
         If m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then

            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskPOS Then
               ' Kiosk terminals use the separate kiosk journal font size; other terminals use
               ' GetJournalFontSize.
               m_ObjJournal.Font = CustomControl.cFonts.GetFont(cGlobalOptions.GetOption.m_JournalFontName, cGlobalOptions.GetOption.KioskJournalFontSize, cGlobalOptions.GetOption.m_JournalFontStyle)
            Else
               m_ObjJournal.Font = CustomControl.cFonts.GetFont(cGlobalOptions.GetOption.m_JournalFontName, GetJournalFontSize, cGlobalOptions.GetOption.m_JournalFontStyle)
            End If


            m_ObjJournal.HeaderFontSize = GetHeaderFontSize()
            m_ObjJournal.SubTotalFontSize = GetSubTotalFontSize()
            m_ObjJournal.ShowAdjustedTimes = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowAdjustedTimesOnReceipt)
            m_ObjJournal.TableText = cUsrTxt.Txt("Table")
            m_ObjJournal.TabText = cUsrTxt.Txt("Tab")
            m_ObjJournal.CoversText = cUsrTxt.Txt("Covers")
            m_ObjJournal.BillText = cUsrTxt.Txt("Bill")
            m_ObjJournal.BorderGap = KeyGap
         End If
         m_ObjJournal.BackColor = Color.Transparent
         m_ObjJournal.BackGroundColour = cGlobalOptions.GetOption.JournalBackGroundColour
         m_ObjJournal.JournalTextColour = cGlobalOptions.GetOption.JournalTextColour
         m_ObjJournal.SentToKPColour = cGlobalOptions.GetOption.SentToKPColour
         m_ObjJournal.JournalHilightColour = cGlobalOptions.GetOption.JournalHilightColour
         m_ObjJournal.InitTheme(gblOptions.cThisECR.ButtonTheme, cGlobalOptions.GetOption.m_ButtonColour)
         m_ObjJournal.SHORTText = cUsrTxt.Txt("SHORT")
         m_ObjJournal.CHANGEText = cUsrTxt.Txt("CHANGE")

         m_ObjJournal.LocalModeText = cUsrTxt.Txt("Local Mode")
         m_ObjJournal.EngineerModeText = cUsrTxt.Txt("Engineer Mode")
         m_ObjJournal.NoTransactionText = cUsrTxt.Txt("No Transaction")
         m_ObjJournal.TrainingTransactionText = cUsrTxt.Txt("Training Transaction")

         m_ObjJournal.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
         m_ObjJournal.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
         m_ObjJournal.HeaderFontName = cGlobalOptions.GetOption.HeaderFontName
         m_ObjJournal.HeaderFontStyle = cGlobalOptions.GetOption.m_HeaderFontStyle

         m_ObjJournal.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap

         If m_objReportViewer IsNot Nothing Then
            m_objReportViewer.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
            m_objReportViewer.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
         End If
         ' The rear display's journal fonts are set from this journal, using the terminal's rear
         ' font size.
         If m_objRearForm IsNot Nothing Then
            m_objRearForm.InitJournalFonts(m_ObjJournal, gblOptions.cThisECR.RearJournalFontSize)
         End If
         ' Done after all colours are assigned: if the text colour equals the background, the text
         ' colour is inverted so journal text stays visible.
         If m_ObjJournal.BackGroundColour = m_ObjJournal.JournalTextColour Then
            m_ObjJournal.JournalTextColour = modColorFunctions.InvertColor(m_ObjJournal.BackGroundColour)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Delegate used to re-enter SafeInitJournalLayoutFonts on the journal's UI thread.
   ''' </summary>
   Delegate Sub DelegateSafeInitJournalLayoutFonts()

    ''' <summary>
    ''' Styles the main keyboard's header, using the same UI-thread re-invoke pattern as the journal
    ''' routine.
    ''' </summary>
    Public Sub SafeInitMainKeyboardLayoutFonts()
        If m_objMainKeyboard Is Nothing Then Exit Sub

      If m_objMainKeyboard.InvokeRequired Then
         Dim d As New DelegateSafeInitMainKeyboardLayoutFonts(AddressOf SafeInitMainKeyboardLayoutFonts)
         Try
            m_objMainKeyboard.Invoke(d)
         Catch ex As Exception
            DoAssert(ex)
         End Try
      Else
         ' In kiosk mode this routine sets the journal's header size to 60 and copies it to the
         ' keyboard, even on small devices. Styling the journal afterwards in non-kiosk mode turns
         ' that 60 back into 0.
         If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskPOS Then
            m_ObjJournal.HeaderSize = 60
            m_objMainKeyboard.HeaderFontSize = GetHeaderFontSize()
            m_objMainKeyboard.HeaderSize = m_ObjJournal.HeaderSize
            m_objMainKeyboard.FlashWhenStockQtyBelow = cGlobalOptions.GetOption.m_iStockQtyFlashMin
         ElseIf m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then
            m_objMainKeyboard.HeaderFontSize = GetHeaderFontSize()
            m_objMainKeyboard.HeaderSize = m_ObjJournal.HeaderSize
            m_objMainKeyboard.FlashWhenStockQtyBelow = cGlobalOptions.GetOption.m_iStockQtyFlashMin
         End If

         m_objMainKeyboard.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
         m_objMainKeyboard.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
         m_objMainKeyboard.HeaderFontName = cGlobalOptions.GetOption.HeaderFontName
         m_objMainKeyboard.HeaderFontStyle = cGlobalOptions.GetOption.m_HeaderFontStyle
         m_objMainKeyboard.HeaderTheme = cGlobalOptions.GetOption.DefaultTheme
      End If
   End Sub
   Delegate Sub DelegateSafeInitMainKeyboardLayoutFonts()
   ''' <summary>
   ''' Styles the quick-service keyboard's header. On larger devices its header size is copied from
   ''' the journal, so the journal's header size should be set first.
   ''' </summary>
   Public Sub SafeInitQuickServiceKeyboardLayoutFonts()
    If m_ObjQuickServiceKeyboard Is Nothing Then Exit Sub

      If m_ObjQuickServiceKeyboard.InvokeRequired Then
         Dim d As New DelegateSafeInitQuickServiceKeyboardLayoutFonts(AddressOf SafeInitQuickServiceKeyboardLayoutFonts)
         Try
            m_ObjQuickServiceKeyboard.Invoke(d)
         Catch ex As Exception
            DoAssert(ex)
         End Try
      Else
         If m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then
            m_ObjQuickServiceKeyboard.HeaderFontSize = GetHeaderFontSize()
            m_ObjQuickServiceKeyboard.HeaderSize = m_ObjJournal.HeaderSize
         End If
         m_ObjQuickServiceKeyboard.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
         m_ObjQuickServiceKeyboard.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
         m_ObjQuickServiceKeyboard.HeaderFontName = cGlobalOptions.GetOption.HeaderFontName
         m_ObjQuickServiceKeyboard.HeaderFontStyle = cGlobalOptions.GetOption.m_HeaderFontStyle
         m_ObjQuickServiceKeyboard.HeaderTheme = cGlobalOptions.GetOption.DefaultTheme
      End If
   End Sub
   Delegate Sub DelegateSafeInitQuickServiceKeyboardLayoutFonts()

   ''' <summary>
   ''' Styles the function bar's header in the same way. On larger devices its header size follows
   ''' the journal's current value.
   ''' </summary>
   Public Sub SafeInitFunctionBarLayoutFonts()
      If m_objFunctionBar Is Nothing Then Exit Sub

      If m_objFunctionBar.InvokeRequired Then
         Dim d As New DelegateSafeInitFunctionBarLayoutFonts(AddressOf SafeInitFunctionBarLayoutFonts)
         Try
            m_objFunctionBar.Invoke(d)
         Catch ex As Exception

            DoAssert(ex)
         End Try
      Else
         If m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then

            m_objFunctionBar.HeaderFontSize = GetHeaderFontSize()
            m_objFunctionBar.HeaderSize = m_ObjJournal.HeaderSize
         End If
         m_objFunctionBar.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
         m_objFunctionBar.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
         m_objFunctionBar.HeaderFontName = cGlobalOptions.GetOption.HeaderFontName
         m_objFunctionBar.HeaderFontStyle = cGlobalOptions.GetOption.m_HeaderFontStyle
         m_objFunctionBar.HeaderTheme = cGlobalOptions.GetOption.DefaultTheme
      End If
   End Sub
   Delegate Sub DelegateSafeInitFunctionBarLayoutFonts()
   ''' <summary>
   ''' Styles the table-plan key: header colours, a colour for each table status taken from the
   ''' numbered global table-status colours, and the default font at a fixed size of 10. No
   ''' device-size check is made here.
   ''' </summary>
   Public Sub SafeInitTablePlanKeyLayoutFonts()
      If m_objTablePlanKey Is Nothing Then Exit Sub

      If m_objTablePlanKey.InvokeRequired Then
         Dim d As New DelegateSafeInitTablePlanKeyLayoutFonts(AddressOf SafeInitTablePlanKeyLayoutFonts)
         Try
            m_objTablePlanKey.Invoke(d)
         Catch ex As Exception

            DoAssert(ex)
         End Try
      Else
         m_objTablePlanKey.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
         m_objTablePlanKey.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
         m_objTablePlanKey.HeaderTheme = cGlobalOptions.GetOption.DefaultTheme
         m_objTablePlanKey.Status_NotOpenColour = cGlobalOptions.GetOption.m_TableStatus1Colour
         m_objTablePlanKey.Status_StoredColour = cGlobalOptions.GetOption.m_TableStatus5Colour
         m_objTablePlanKey.Status_BillPrintedColour = cGlobalOptions.GetOption.m_TableStatus3Colour
         m_objTablePlanKey.Status_InUseColour = cGlobalOptions.GetOption.m_TableStatus4Colour
         m_objTablePlanKey.TableFontName = cGlobalOptions.GetOption.DefaultFontName
         ' The table font size is fixed at 10 and does not follow any global font-size option.
         m_objTablePlanKey.TableFontSize = 10
         m_objTablePlanKey.TableFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
      End If
   End Sub
   Delegate Sub DelegateSafeInitTablePlanKeyLayoutFonts()
#End Region
#End Region
End Class
