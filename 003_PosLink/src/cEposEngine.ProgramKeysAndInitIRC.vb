' Runs the programming keys of the POS engine: choosing and opening a program setup form, sending
' program data to other terminals or fetching it from them, running batch reports, and rebuilding
' the IRC table of terminals. Each public key action first calls SignOnCheck and reports its
' outcome to the caller through the iRetCode and szText of a KEYRETURN_STRUCT. Program entries are
' found by creating an instance of each recordset type in gblOptions.arrDataBaseTypes and asking
' it for its program information. The chosen entry's SetupForm name is resolved by reflection into
' a frmProgramBase, which is then hosted inside m_objProgPanel. State that lasts between calls is
' kept in m_objCurrentProgram, m_objCurrentProgForm and the m_Prog_ fields, and the selection
' dialog's event handlers also change it.
Imports PosLink
Imports EposDatabase
Imports EposConstants
Imports CustomControl
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports EposDatabase.KeyboardControl
Imports PosLink.cEngineBase

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase



    ''' <summary>
    ''' Returns a new instance of the form class named szFormName, or Nothing when no such type
    ''' exists or creating it throws. The type name is the executing assembly's simple name followed
    ''' by a dot and the form name, so a form is found only when its namespace matches that assembly
    ''' name.
    ''' </summary>
    Private Function GetProgramForm(ByVal szFormName As String) As frmProgramBase
        'purpose:
        '   Try To Create the frmProgramBase Form
        Dim objForm As frmProgramBase = Nothing
        ' FullName has the form "Name, Version=..., Culture=...", so the text before the first
        ' comma is the simple assembly name.
        Dim szAssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.FullName.Split(CChar(","))(0)
        szAssemblyName = Trim(szAssemblyName)
        If szAssemblyName.Length > 0 Then
            szAssemblyName = szAssemblyName & "."
        End If
        Dim szActualForm As String = String.Empty
        ' On small devices the "Mini" variant is tried first. For example, "frmPLU" is looked up
        ' as "PosLink.frmPLUMini" and, if that is missing, as "PosLink.frmPLU".
        If gblOptions.eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
            szActualForm = szFormName & "Mini"
        Else
            szActualForm = szFormName
        End If
        Dim objForms As System.Type = Nothing
        ' Type.GetType is called with throwOnError False and ignoreCase True. An unknown name
        ' therefore gives Nothing rather than an exception, and the letter case in SetupForm does
        ' not have to match.
        objForms = Type.GetType(szAssemblyName & szActualForm, False, True)
        If objForms Is Nothing Then
            ' The fallback runs only when the name was changed, so on a normal device a missing
            ' form is not looked up a second time.
            If szFormName <> szActualForm Then
                objForms = Type.GetType(szAssemblyName & szFormName, False, True)
            End If
        End If
        If Not objForms Is Nothing Then
            Try
                ' An exception from the constructor, or a type that is not a frmProgramBase, goes
                ' to DoAssert and leaves the result as Nothing, so callers must handle a missing
                ' form.
                objForm = CType(Activator.CreateInstance(objForms.UnderlyingSystemType), frmProgramBase)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        End If
        Return objForm
    End Function

    ''' <summary>
    ''' Renders the report viewer's content into a cPrintDocument and sends it to this terminal's
    ''' receipt printer. Every failure sets ResultError and a user-facing text. When bPrintOnThread
    ''' is True, only the creation of the document is checked, because the outcome of the threaded
    ''' print is not reported back.
    ''' </summary>
    Private Function PrintReport(ByVal bPrintOnThread As Boolean, ByVal iNoCopies As Integer, ByRef objReportViewer As CustomControl.ReportView, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        'purpose:
        '          Prints a passed report object. 

        Dim objPrinter As New EposDatabase.cPrinters
        Dim objPrintDoc As cPrintDocument
        Dim objTillPrinter As EposDatabase.cPrintersRec
        Dim vReturnVal As KEYRETURN_STRUCT

        vReturnVal = New KEYRETURN_STRUCT

        ' Zero or negative copy counts are raised to one, so a caller that passes 0 still gets a
        ' single print.
        If iNoCopies < 1 Then
            iNoCopies = 1
        End If

        'if printer has been configured
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            'locate cPrinter object
            objTillPrinter = objPrinter.FindCache(gblOptions.cThisECR.ReceiptPrinter)
            'if valid
            If Not objTillPrinter Is Nothing Then
                objPrintDoc = New cPrintDocument
                'parameterise cPrintDocument with additional information
                objPrintDoc.PrinterNo = objTillPrinter.m_lPrinterNo
                objPrintDoc.DocDesc = "Print Report"
                objPrintDoc.CurrencyChar = Me.CurrencySymbolFormatted

                objPrintDoc.NoOfCopies = iNoCopies
                'add current report object lines to end of printdocument
                If cPrinting.CreatePrintDoc(objPrintDoc, objReportViewer, objCurrentClerk) > 0 Then
                    'if ok then print on a thread or print now
                    If bPrintOnThread Then
                        objPrintDoc.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)
                    Else
                        If Not objPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR) Then
                            vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            vReturnVal.szText = objPrintDoc.LastError
                        End If
                    End If
                Else
                    vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    vReturnVal.szText = EposDatabase.cUsrTxt.Txt("Failed To Create Print Document")
                End If
            Else
                vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                vReturnVal.szText = EposDatabase.cUsrTxt.Txt("Receipt Printer #1 Not Found", gblOptions.cThisECR.ReceiptPrinter)
            End If
        Else
            vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            vReturnVal.szText = EposDatabase.cUsrTxt.Txt("No Receipt Printer Configured")
        End If

        ' The cPrinters object is closed on every path, including the error paths, because all
        ' branches fall through to this line.
        objPrinter.Close()

        Return vReturnVal

    End Function

    ''' <summary>
    ''' Gives the area that dialogs are scaled against: the client width, and the client height
    ''' minus two status-bar heights. For example, a height of 768 with a status bar of 40 gives
    ''' 688. Negative results are clamped to 0. With no base form, the Size keeps its default of 0
    ''' by 0.
    ''' </summary>
    Private Function WorkingArea() As System.Drawing.Size
        Dim rect As System.Drawing.Size
        If Not m_ObjBaseForm Is Nothing Then
            rect.Width = Me.ClientRectamgleWidth
            rect.Height = Me.ClientRectamgleHeight - StatusBarHeight * 2
            If rect.Height < 0 Then
                rect.Height = 0
            End If
        End If
        Return rect
    End Function

    'Program form stuff
    ''' <summary>
    ''' These fields keep the menu's list and offset state between calls, for the life of this
    ''' engine instance.
    ''' </summary>
    Public Function Program_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal eProgNo As EposDatabase.cProgramItems.enumProgramOptions, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        ' On success vReturnVal keeps ResultOK. Every error path sets ResultError together with a
        ' message for the caller to show.
        Dim vReturnVal As KEYRETURN_STRUCT
        Dim objSelectProgram As frmSelectProgram

        vReturnVal = New KEYRETURN_STRUCT
        vReturnVal.szText = String.Empty
        vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultOK

        ' A keyboard-started call starts with close-after-exit off; it is switched on further down
        ' only when a key's program number is matched.
        If Not objFromKeyboard Is Nothing Then
            'This is here fortest only
            m_objCurrentProgram.m_bCloseAfterExit = False
        End If

        ' The result of the sign-on check replaces the default set above. Anything other than
        ' ResultOK ends the key action before a dialog is created.
        vReturnVal = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

        If vReturnVal.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
            Return vReturnVal
        End If

        objSelectProgram = New frmSelectProgram(True, m_ObjBaseForm)
        Dim szSize As Size

        'NOTE:
        '    If the add % to frmSelect Program's size is changed from 150% 
        '    then the filter criteria page will need altered accordingly
        szSize = cUtilities.ScaleDimensions(objSelectProgram.Size, WorkingArea, 150)
        objSelectProgram.Size = szSize


        ' The current program is cleared, so a failed lookup below cannot reuse the entry from an
        ' earlier call.
        m_objCurrentProgram.m_objCurrentProg = Nothing

        ' A positive program number means a key is tied to one program, so the menu is skipped and
        ' that program is looked up directly. A value of zero or below opens the full program
        ' menu.
        If eProgNo > 0 Then
            Me.m_ObjBaseForm.SafeShowWaitCursor(True)
            'OK we may have chosen by progNo more than one type of program due to to many variables.
            'We need to find the first one we want...menu item key created from prog code num - prompted
            Dim objProgItems As EposDatabase.cRecordset.cProgInfo
            Dim objDBType As System.Type
            ' The recordset types are searched in list order, and the first non-linked item whose
            ' ProgramNo matches wins. A type that cannot be created is skipped, not treated as an
            ' error.
            For Each objDBType In gblOptions.arrDataBaseTypes
                Dim objProgInfo As EposDatabase.cCollection
                Dim objRecordset As EposDatabase.cRecordset
                Try
                    objRecordset = CType(Activator.CreateInstance(objDBType.UnderlyingSystemType), EposDatabase.cRecordset)
                Catch ex As Exception
                    objRecordset = Nothing
                End Try
                If Not objRecordset Is Nothing Then
                    objProgInfo = objRecordset.ProgramInfo
                    If Not objProgInfo Is Nothing Then
                        For Each objProgItems In objProgInfo.Items
                            'Ignore linked items, use the main menu item that contains the code.
                            If Not objProgItems.LinkedItem Then
                                If objProgItems.ProgramNo = eProgNo Then
                                    m_objCurrentProgram.m_objCurrentProg = objProgItems
                                    If objFromKeyboard Is Nothing Then
                                        Exit For
                                    Else
                                        ' When the call comes from a keyboard, cancelling the
                                        ' offset dialog quits it instead of returning to the
                                        ' program list. The program form is also closed after
                                        ' exit.
                                        objSelectProgram.CancelQuits = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' Once a match is found in one recordset type, the remaining types are not
                ' searched.
                If Not m_objCurrentProgram.m_objCurrentProg Is Nothing Then
                    If objFromKeyboard Is Nothing Then
                        Exit For
                    Else
                        m_objCurrentProgram.m_bCloseAfterExit = True
                        Exit For
                    End If
                End If
            Next

            If Not m_objCurrentProgram.m_objCurrentProg Is Nothing Then
                ' Programs with offsets still need the user to pick a record, so the dialog opens
                ' directly in offset mode. Otherwise the form is created now, and the menu dialog
                ' below is skipped.
                If m_objCurrentProgram.m_objCurrentProg.HasOffsets Then
                    objSelectProgram.SelectedProgram = m_objCurrentProgram.m_objCurrentProg
                    objSelectProgram.CurrentMode = frmSelectProgram.eMode.eSelectOffset
                Else
                    'No offsets so we can get the form straight away 
                    m_objCurrentProgForm = GetProgramForm(m_objCurrentProgram.m_objCurrentProg.SetupForm)
                End If
            Else
                ' No program matched the key. The wait cursor is cleared and the unused dialog
                ' disposed here, because this path returns before the shared cleanup further down.
                vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                vReturnVal.szText = cUsrTxt.Txt("Invalid Key")
                Me.m_ObjBaseForm.SafeShowWaitCursor(False)
                objSelectProgram.Dispose()
                Return vReturnVal
            End If
            Me.m_ObjBaseForm.SafeShowWaitCursor(False)
        Else
            'No Key pressed show menus.
            objSelectProgram.CurrentMode = frmSelectProgram.eMode.eSelectProgram
        End If

        ' The menu dialog is shown only while no program form has been obtained, either for a menu
        ' call or for a program that needs an offset chosen.
        If m_objCurrentProgForm Is Nothing Then

            'ok we need to decide which menu to show user at this stage
            Me.HandleKeyCount += 1
            ' The saved sort, scroll, selection and filter state is restored before InitList and
            ' read back after the dialog closes, so the next call reopens the menu where the user
            ' left it.
            objSelectProgram.ListSortCol = m_Prog_ListSortCol
            objSelectProgram.ListSortOrder = m_Prog_ListSortOrder
            objSelectProgram.ListTopIndex = m_Prog_ListTopIndex
            objSelectProgram.ListSelectedIndex = m_Prog_ListSelectedIndex
            objSelectProgram.SearchCol = CInt(frmSelectProgram.ProgramColumns.eDescription)
            objSelectProgram.OffsetSortCol = m_Prog_OffsetSortCol
            objSelectProgram.OffsetSortOrder = m_Prog_OffsetSortOrder
            objSelectProgram.OffsetTopIndex = m_Prog_OffsetTopIndex
            objSelectProgram.OffsetSelectedIndex = m_Prog_OffsetSelectedIndex
            objSelectProgram.FilterField = m_Prog_FilterField
            objSelectProgram.FilterVal = m_Prog_FilterVal

            objSelectProgram.InitList()
            ' The delete and before-list handlers are attached only while the dialog is modal. The
            ' dialog can then make changes that are checked after an edit and update the current
            ' program as the user moves between lists.
            AddHandler objSelectProgram.OnDelete, (New frmSelectProgram.OnDeleteEventHandler(AddressOf OnProgramDelete))
            AddHandler objSelectProgram.OnBeforeInitList, (New frmSelectProgram.OnBeforeInitListEventHandler(AddressOf OnBeforeInitList))

            'Default Auto Close To Global Setting
            objSelectProgram.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

            objSelectProgram.ShowDialog(m_ObjBaseForm)

            m_Prog_ListSortCol = objSelectProgram.ListSortCol
            m_Prog_ListSortOrder = objSelectProgram.ListSortOrder
            m_Prog_ListTopIndex = objSelectProgram.ListTopIndex
            m_Prog_ListSelectedIndex = objSelectProgram.ListSelectedIndex
            m_Prog_OffsetSortCol = objSelectProgram.OffsetSortCol
            m_Prog_OffsetSortOrder = objSelectProgram.OffsetSortOrder
            m_Prog_OffsetTopIndex = objSelectProgram.OffsetTopIndex
            m_Prog_OffsetSelectedIndex = objSelectProgram.OffsetSelectedIndex
            m_Prog_FilterField = objSelectProgram.FilterField
            m_Prog_FilterVal = objSelectProgram.FilterVal
            ' RemoveHandler with a new delegate still detaches the handler, because delegates for
            ' the same method on the same instance compare as equal.
            RemoveHandler objSelectProgram.OnDelete, (New frmSelectProgram.OnDeleteEventHandler(AddressOf OnProgramDelete))
            RemoveHandler objSelectProgram.OnBeforeInitList, (New frmSelectProgram.OnBeforeInitListEventHandler(AddressOf OnBeforeInitList))
            ' Only OK carries a selection. Any other close resets the offset to -1, clears the
            ' item data and drops both the program and its form, so nothing is opened below.
            If objSelectProgram.DialogResult = DialogResult.OK Then
                m_objCurrentProgram.m_lOffset = objSelectProgram.SelectedOffset
                m_objCurrentProgram.m_szItemData = objSelectProgram.StringItemData
                m_objCurrentProgram.m_objCurrentProg = objSelectProgram.SelectedProgram
                ' The selected program replaces any match found from the key. The form is looked
                ' up from that selected program's SetupForm.
                m_objCurrentProgForm = GetProgramForm(m_objCurrentProgram.m_objCurrentProg.SetupForm)
            Else
                m_objCurrentProgram.m_lOffset = -1
                m_objCurrentProgram.m_szItemData = String.Empty
                m_objCurrentProgram.m_objCurrentProg = Nothing
                m_objCurrentProgForm = Nothing
            End If
            Me.HandleKeyCount -= 1
        End If

        objSelectProgram.Dispose()
        objSelectProgram = Nothing

        If Not m_objCurrentProgForm Is Nothing Then
            Dim szMsg As String
            szMsg = String.Empty
            ' CheckOffset decides whether the chosen record can be opened. On refusal, the message
            ' it fills in becomes the error text returned to the caller.
            If m_objCurrentProgForm.CheckOffset(m_objCurrentProgram.m_lOffset, szMsg) Then
                m_objProgPanel.BringToFront()
                ' A Form must stop being top-level before it can be given a parent control.
                ' Otherwise Windows Forms rejects setting Parent to the panel.
                m_objCurrentProgForm.TopLevel = False
                m_objCurrentProgForm.Location = New System.Drawing.Point(0, 0)
                m_objCurrentProgForm.Size = m_objProgPanel.Size
                m_objCurrentProgForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' CurrentProgram is set before LoadRecord, so the form knows which program the
                ' offset and item data belong to when it loads them. The wait cursor is shown only
                ' during loading.
                m_objCurrentProgForm.CurrentProgram = m_objCurrentProgram.m_objCurrentProg
                m_objCurrentProgForm.LoadRecord(m_objCurrentProgram.m_lOffset, m_objCurrentProgram.m_szItemData)
                m_objCurrentProgForm.Cursor = System.Windows.Forms.Cursors.Default
                m_objCurrentProgForm.Parent = m_objProgPanel
                m_objProgPanel.Visible = True
                m_objCurrentProgForm.Parent = m_objProgPanel
                m_objCurrentProgForm.Show()
            Else
                vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                vReturnVal.szText = szMsg
            End If
        End If

        Return vReturnVal

    End Function

    ''' <summary>
    ''' Clears the IRC table of other terminals and reinitialises this terminal with the network. It
    ''' can then print a ticket listing the online terminals grouped by location, and show the
    ''' results. Everything after the optional confirmation runs only when the first button is
    ''' chosen.
    ''' </summary>
    Private Sub InitIRC(ByVal bWantConfirmation As Boolean, ByVal bDeleteALLFirst As Boolean, ByVal bPrintTicket As Boolean, ByVal bShowDialogResults As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs)

        UnhandledExceptionManager.AddCustomTrace("In InitIRC WantConfirm = " & bWantConfirmation & " DeleteAll = " & bDeleteALLFirst & " PrintTicket = " & bPrintTicket & " ShowRes = " & bShowDialogResults)

        Dim eDialog As frmPopupBase.eButtonSelected
        If bWantConfirmation Then
            ' The popup passes 30 and eButton2 straight to SafeShowMsgBox. The first button is OK
            ' and the second is Cancel. Without confirmation, the code acts as if OK had been
            ' chosen.
            eDialog = SafeShowMsgBox(cUsrTxt.Txt("Initialize IRC"), cUsrTxt.Txt("Are You Sure"), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
        Else
            eDialog = frmPopupBase.eButtonSelected.eButton1
        End If

        If eDialog = frmPopupBase.eButtonSelected.eButton1 Then
            Dim objIRCFile As New cIRCFile


            Me.m_ObjBaseForm.SafeShowWaitCursor(True)

            'Always delete offline terminals
            objIRCFile.DeleteALL("VLanNo <> " & gblOptions.cThisECR.VLan)

            'Do we delete everything else
            If bDeleteALLFirst Then
                'Delete the entire database
                objIRCFile.DeleteALL("EcrNo <> " & gblOptions.cThisECR.EcrNo)
            End If

            'Once we have deleted save the changes
            'Broadcast these changes if we have connectivity 
            Dim objLabel As Label = Nothing

            'Send the IRC Changs ( Includes the new Vlan)
            BroadCastOnLine(objLabel)

            Dim oTCPClient2 As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

            ' InitThisTerminal runs only after a successful connection. Disconnect is called
            ' either way, so a failed connect still releases the client.
            If oTCPClient2.Connect(gblOptions.cThisECR, 16000) Then
                oTCPClient2.InitThisTerminal()
            End If
            oTCPClient2.Disconnect()
            oTCPClient2 = Nothing

            'print ticket
            If bPrintTicket AndAlso gblOptions.cThisECR.ReceiptPrinter > 0 Then
                ' One cECRRec is reused for every printed row. InitFromIRCDatabase refills it from
                ' the current IRC record each time.
                Dim objECR As New cECRRec
                Dim objPrintTicket As New cPrintDocument
                objPrintTicket.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                objPrintTicket.DocDesc = cUsrTxt.Txt("Init IRC")
                Dim objLine As cPrintDocLine
                objLine = New cPrintDocLine
                objLine.AddHeader(cUsrTxt.Txt("Terminal Network"), False, True, True, cPrintDocLine.enumJustify.eCentre)
                objPrintTicket.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddHeader(cUsrTxt.Txt("VLan") & " " & gblOptions.cThisECR.VLan, False, True, True, cPrintDocLine.enumJustify.eCentre)
                objPrintTicket.AddLine = objLine

                Dim szMaster As String
                Dim szDescription As String
                'First, Section Unallocated LOcations
                Dim hshtLocations As New Collections.Hashtable
                Dim lLocKey As Long

                objIRCFile.FindOnlineEcrs(, True)
                While Not objIRCFile.EOF

                    ' Each Location value is converted with CLng, so the keys are Long values.
                    ' This matches the Long lookups made later.
                    lLocKey = CLng(objIRCFile.StringValue("Location"))
                    If Not hshtLocations.ContainsKey(lLocKey) Then
                        hshtLocations.Add(lLocKey, Nothing)
                    End If

                    objIRCFile.MoveNext()

                End While

                ' The IRC cursor is closed before the same object runs the location queries below.
                objIRCFile.Close()

                lLocKey = 0
                Dim bFirstEntry As Boolean = True
                'to see if there are any bol terminals
                If hshtLocations.ContainsKey(lLocKey) Then

                    objIRCFile.FindOnlineEcrsByLocation(, 0)
                    While Not objIRCFile.EOF
                        ' The location header and column titles are written only before the first
                        ' terminal row, so a location whose query returns no rows adds nothing to
                        ' the ticket.
                        If bFirstEntry Then
                            objPrintTicket.AddBlankLine()

                            objLine = New cPrintDocLine
                            objLine.AddHeader(cUsrTxt.Txt("Location") & " " & 0, False, True, True, cPrintDocLine.enumJustify.eLeft)
                            objPrintTicket.AddLine = objLine

                            objLine = New cPrintDocLine
                            objLine.AddLine(EposDatabase.cUsrTxt.Txt("ECR") & " " & EposDatabase.cUsrTxt.Txt("DESCRIPTION") & "        " & EposDatabase.cUsrTxt.Txt("LIC") & "  " & EposDatabase.cUsrTxt.Txt("MASTER"), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objPrintTicket.AddLine = objLine

                            objPrintTicket.AddBlankLine()
                            bFirstEntry = False
                        End If

                        objECR.InitFromIRCDatabase(objIRCFile)

                        If objECR.IsMaster Then
                            szMaster = "Y"
                        Else
                            szMaster = "N"
                        End If

                        ' The description column is always 20 characters wide: longer text is cut
                        ' and shorter text is padded with spaces.
                        If objECR.Description.Length > 20 Then
                            szDescription = objECR.Description.Substring(0, 20)
                        Else
                            szDescription = objECR.Description.PadRight(20, " "c)
                        End If

                        objLine = New cPrintDocLine
                        ' Each row is the ECR number padded to 4 characters, the 20-character
                        ' description, the licence number padded to 5 characters, and then Y or N
                        ' for master. For example, ECR 12 "Front Bar", licence 305, master gives
                        ' "12  Front Bar           305  Y". PadRight never shortens text, so
                        ' longer numbers push the later columns to the right.
                        objLine.AddLine(objECR.EcrNo.ToString.PadRight(4, " "c) & szDescription & objECR.LicenceNo.ToString.PadRight(5, " "c) & szMaster, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintTicket.AddLine = objLine

                        objIRCFile.MoveNext()
                    End While

                    objIRCFile.Close()

                End If

                ' The locations are walked in LocationNo order. A location is printed only if it
                ' is in the set collected above, so the ticket order follows the location table
                ' and not the order in the IRC table.
                Dim objLocation As New cLocations
                objLocation.OrderBy = "LocationNo"
                objLocation.Find("")

                While Not objLocation.EOF

                    lLocKey = objLocation.LongValue("LocationNo")
                    If hshtLocations.ContainsKey(lLocKey) Then

                        ' bFirstEntry is reset for each location, so each group gets its own
                        ' header from the location's Description.
                        bFirstEntry = True

                        objIRCFile.FindOnlineEcrsByLocation(, lLocKey)
                        While Not objIRCFile.EOF
                            If bFirstEntry Then
                                objPrintTicket.AddBlankLine()

                                objLine = New cPrintDocLine
                                objLine.AddHeader(objLocation.StringValue("Description"), False, True, True, cPrintDocLine.enumJustify.eLeft)
                                objPrintTicket.AddLine = objLine

                                objLine = New cPrintDocLine
                                objLine.AddLine(EposDatabase.cUsrTxt.Txt("ECR") & " " & EposDatabase.cUsrTxt.Txt("DESCRIPTION") & "         " & EposDatabase.cUsrTxt.Txt("LIC") & "  " & EposDatabase.cUsrTxt.Txt("MASTER"), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                objPrintTicket.AddLine = objLine

                                objPrintTicket.AddBlankLine()
                                bFirstEntry = False
                            End If


                            objECR.InitFromIRCDatabase(objIRCFile)

                            If objECR.IsMaster Then
                                szMaster = "Y"
                            Else
                                szMaster = "N"
                            End If

                            If objECR.Description.Length > 20 Then
                                szDescription = objECR.Description.Substring(0, 20)
                            Else
                                szDescription = objECR.Description.PadRight(20, " "c)
                            End If

                            objLine = New cPrintDocLine
                            objLine.AddLine(objECR.EcrNo.ToString.PadRight(4, " "c) & szDescription & objECR.LicenceNo.ToString.PadRight(5, " "c) & szMaster, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objPrintTicket.AddLine = objLine

                            objIRCFile.MoveNext()

                        End While

                        objIRCFile.Close()
                    End If
                    objLocation.MoveNext()
                End While
                objLocation.Close()

                objPrintTicket.AddBlankLine()
                objPrintTicket.AddFooterLine(objCurrentClerk, gblOptions.cThisECR, "P")
                ' The ticket is printed on a thread, so this method does not wait for the printer
                ' or report a print failure.
                objPrintTicket.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)

            End If

            If Not m_ObjBaseForm Is Nothing Then
                Me.m_ObjBaseForm.SafeShowWaitCursor(False)
            End If

            If bShowDialogResults Then
                Dim objSelectEcrs As New frmSelectEcr

                Dim szSize As System.Drawing.Size
                ' The results dialog is scaled in the same way as the program menu, against
                ' WorkingArea with the factor 150.
                szSize = EposDatabase.cUtilities.ScaleDimensions(objSelectEcrs.Size, WorkingArea, 150)
                objSelectEcrs.Size = szSize

                objSelectEcrs.ShowEcrsForIRCInit()

                'Set object timeout
                objSelectEcrs.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

                objSelectEcrs.ShowDialog(m_ObjBaseForm)
                objSelectEcrs.Dispose()

                'DEFECT: 37955
                Me.InitMasterTerminal(False)

            End If

            ' When the engine is in program mode, ProgramReport is called after the
            ' reinitialisation.
            If CurrentMode = EngineEnums.eMode.eProgramMode Then
                ProgramReport()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Opens the dialog for sending program data to other terminals. When eProgNo is positive, the
    ''' program is already fixed and the dialog starts on terminal selection; otherwise it starts on
    ''' program selection.
    ''' </summary>
    Public Function ProgramSendData_Keyaction(ByRef objJournal As CustomControl.CustomJournal,
                                              ByRef objTrans As cTransaction,
                                              ByVal eProgNo As EposDatabase.cProgramItems.enumProgramOptions,
                                              ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                              ByVal bFromMacro As Boolean,
                                              ByRef objRearForm As CustomControl.frmRearScreen,
                                              ByVal bUnattended As Boolean,
                                              ByVal objRearDisplay As cRearDisplay,
                                              ByRef objSalesBroadcast As cSalesBroadcast,
                                              ByRef objCCTVDevice As cCCTVDevice,
                                              ByRef objCurrentClerk As cClerkRec,
                                              ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim vReturnVal As KEYRETURN_STRUCT
        Dim objSendProgram As frmSendProgram

        vReturnVal = New KEYRETURN_STRUCT
        vReturnVal.szText = String.Empty
        vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultOK

        vReturnVal = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

        If vReturnVal.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
            Return vReturnVal
        End If

        ' The dialog is created before the terminal count is checked. This is why it is disposed
        ' after the If block on both paths.
        objSendProgram = New frmSendProgram(-1, eProgNo)

        ' With no terminals to send to, the dialog is never shown, and the caller gets an error
        ' text instead.
        If objSendProgram.TillsCount = 0 Then
            vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            vReturnVal.szText = cUsrTxt.Txt("No Terminals To Send Data")
        Else

            If eProgNo > 0 Then
                objSendProgram.InitList(frmSendProgram.eSendSelection.eTills)
            Else

                objSendProgram.InitList(frmSendProgram.eSendSelection.eProgram)
            End If

            'Set object timeout
            objSendProgram.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

            objSendProgram.ShowDialog(m_ObjBaseForm)
        End If

        objSendProgram.Dispose()
        objSendProgram = Nothing

        Return vReturnVal

    End Function

    ''' <summary>
    ''' Wraps the first cProgInfo that any recordset type reports through HasProgram into a one-item
    ''' list of RoundedListViewItem, with the info in ItemData. The list is empty when eProgNo is
    ''' not positive, when no type list is set, or when no type has the program.
    ''' </summary>
    Private Function GetProgramInfo(ByVal eProgNo As EposDatabase.cProgramItems.enumProgramOptions) As ArrayList
        Dim arrReturnVal As New ArrayList
        If eProgNo > 0 Then
            Dim objDBType As System.Type
            Dim objProgramInfo As EposDatabase.cRecordset.cProgInfo = Nothing
            If Not gblOptions.arrDataBaseTypes Is Nothing Then
                'OK we may have chosen by progNo more than one type of program item 
                For Each objDBType In gblOptions.arrDataBaseTypes
                    Dim objRecordset As EposDatabase.cRecordset
                    Try
                        ' Types that cannot be created as a cRecordset are skipped, so one bad
                        ' entry does not stop the search.
                        objRecordset = CType(Activator.CreateInstance(objDBType.UnderlyingSystemType), EposDatabase.cRecordset)
                    Catch ex As Exception
                        objRecordset = Nothing
                    End Try
                    If Not objRecordset Is Nothing Then
                        objProgramInfo = objRecordset.HasProgram(eProgNo)
                        If Not objProgramInfo Is Nothing Then
                            Exit For
                        End If
                    End If
                Next
            End If
            If Not objProgramInfo Is Nothing Then
                Dim objListItem As RoundedListview.RoundedListViewItem
                objListItem = New RoundedListview.RoundedListViewItem
                objListItem.ItemData = objProgramInfo
                arrReturnVal.Add(objListItem)
            End If
        End If

        Return arrReturnVal
    End Function

    ''' <summary>
    ''' Opens the dialog for fetching program data from another terminal. After a successful call it
    ''' reloads the images, biometric templates, keyboards and disabled keys that the fetched data
    ''' may have changed.
    ''' </summary>
    Public Function ProgramGetData_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal eProgNo As EposDatabase.cProgramItems.enumProgramOptions, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim vReturnVal As KEYRETURN_STRUCT
        Dim objGetProgram As frmGetProgram

        vReturnVal = New KEYRETURN_STRUCT
        vReturnVal.szText = String.Empty
        vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultOK

        vReturnVal = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

        If vReturnVal.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
            Return vReturnVal
        End If

        ' arrProgs stays Nothing unless a positive program number matches a recordset type. In
        ' that case it holds one item with the found cProgInfo, in the same form that
        ' GetProgramInfo builds.
        Dim arrProgs As ArrayList = Nothing
        If eProgNo > 0 Then
            Dim objDBType As System.Type
            Dim objProgramInfo As EposDatabase.cRecordset.cProgInfo = Nothing
            'OK we may have chosen by progNo more than one type of program item 
            For Each objDBType In gblOptions.arrDataBaseTypes
                Dim objRecordset As EposDatabase.cRecordset
                Try
                    objRecordset = CType(Activator.CreateInstance(objDBType.UnderlyingSystemType), EposDatabase.cRecordset)
                Catch ex As Exception
                    objRecordset = Nothing
                End Try
                If Not objRecordset Is Nothing Then
                    objProgramInfo = objRecordset.HasProgram(eProgNo)
                    If Not objProgramInfo Is Nothing Then
                        Exit For
                    End If
                End If
            Next
            If Not objProgramInfo Is Nothing Then
                arrProgs = New ArrayList
                Dim objListItem As RoundedListview.RoundedListViewItem
                objListItem = New RoundedListview.RoundedListViewItem
                objListItem.ItemData = objProgramInfo
                arrProgs.Add(objListItem)
            End If
        End If

        objGetProgram = New frmGetProgram(arrProgs, 0)

        ' The dialog is shown only when there are terminals to fetch from. Otherwise the call ends
        ' with an error, and the refresh below is skipped.
        If objGetProgram.TillsCount > 0 Then

            If eProgNo > 0 Then
                objGetProgram.InitList(frmGetProgram.eGetSelection.eTills)
            Else
                objGetProgram.InitList(frmGetProgram.eGetSelection.eProgram)
            End If
            objGetProgram.ShowDialog(m_ObjBaseForm)
        Else
            vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            vReturnVal.szText = cUsrTxt.Txt("No Terminals To Get Data From")
        End If

        ' Whether company codes were among the selected programs is read before Dispose, because
        ' the dialog cannot be asked after it has been disposed.
        Dim bIsCheckCompanyCode As Boolean = objGetProgram.ProgramSelected(EposDatabase.cProgramItems.enumProgramOptions.CompanyCodes)
        objGetProgram.Dispose()
        objGetProgram = Nothing

        ' The refresh runs whenever the sign-on check passed and terminals existed, whatever the
        ' user did in the dialog, because closing the dialog does not change vReturnVal.
        If vReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            'FES Should have dispaearred
            RaiseEvent ReadBackGroundImages(Me, EventArgs.Empty)

            cBioMetric.ReadBioTemplates()

            If CurrentMode = EngineEnums.eMode.eProgramMode Then
                ' The program keyboard is rebuilt only in program mode, where it is the keyboard
                ' in use.
                SafeInitProgramKeyboard(True)
            End If

            'refresh the disabledkeys array with any new disabled keys
            InitDisabledAndStockKeys(gblOptions.szAppPath, False, Nothing)

            'this needs to be in here else we end up with disabled keys collection in the button table pan
            Me.ReInitKeybaord = True
            Me.ReInitTablePan = True
            Me.ReInitFunctionBar = True

            ' Company code changes also reload the global flag details before
            ' CheckCompanyCodeChanged(True) runs.
            If bIsCheckCompanyCode Then
                ReInitGlobalFlagDetails()
                CheckCompanyCodeChanged(True)
            End If
        End If

        Return vReturnVal

    End Function

    ''' <summary>
    ''' The pressed key's KeyOffset is used as the batch report number. The header record is loaded
    ''' for that number, and the report is run in the engine's report viewer.
    ''' </summary>
    Public Function BatchReports_KeyAction(ByRef objTrans As EposDatabase.cTransaction, ByRef objKey As CustomControl.KeyboardControl.cButton, ByVal objFromKeybard As CustomControl.KeyboardControl, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByVal objThisECR As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        Dim objBatchReportsHead As New EposDatabase.cBatchReportsHead
        Dim objBatchReportsHeadRec As EposDatabase.cBatchReportsHeadRec = Nothing

        ' When the query fails or returns no row, objBatchReportsHeadRec stays Nothing, and
        ' RunBatchReport receives Nothing.
        If objBatchReportsHead.Open("Select * From " & objBatchReportsHead.TableName & " Where ReportNo=" & objKey.KeyOffset, False) Then
            If Not objBatchReportsHead.EOF Then
                objBatchReportsHeadRec = New EposDatabase.cBatchReportsHeadRec
                objBatchReportsHeadRec.InitFromDatabase(objBatchReportsHead)
            End If
        End If
        ' The header recordset is closed on every path before the report runs, so no cursor stays
        ' open while RunBatchReport works.
        objBatchReportsHead.Close()

        Return RunBatchReport(objTrans, objBatchReportsHeadRec, False, Nothing, objCurrentClerk, m_objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)

    End Function


    ''' <summary>
    ''' A record deleted from a program list gets the same follow-up as a program edit.
    ''' </summary>
    Private Sub OnProgramDelete(ByVal sender As Object, ByVal e As frmSelectProgram.SelectProgramEventArgs)
        ' Events without a program carry nothing to check, so they are ignored.
        If e.ProgNo Is Nothing Then Exit Sub
        ' The handler has no context from the key press, so the clerk, rear display, CCTV device
        ' and sales broadcast objects are taken from gblOptions.
        CheckAfterProgramEdit(e.ProgNo.ProgramNo, e.Offset, True, gblOptions.objCurrentClerk, False, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast)
    End Sub

    ''' <summary>
    ''' The program whose records are about to be listed becomes the current program, so the
    ''' follow-up to an edit or a delete acts on it.
    ''' </summary>
    Private Sub OnBeforeInitList(ByVal sender As Object, ByVal e As frmSelectProgram.SelectProgramEventArgs)
        ' A Nothing ProgNo leaves the current program as it was.
        If e.ProgNo IsNot Nothing Then m_objCurrentProgram.m_objCurrentProg = e.ProgNo
    End Sub
End Class
End Namespace
