' Implements three function-key handlers of the EPOS engine. One shows a read-only list of the
' properties of the transaction line selected in the journal. The other two drive StockLink's
' end-of-day and end-of-session runs. Each handler returns a KEYRETURN_STRUCT and reports failure
' by setting iRetCode to ResultError with a user-facing message in szText, and each later stage
' runs only while iRetCode still equals ResultOK. The StockLink handlers read the Control rows
' whose SeqType is 'Session' and 'BusDate', treating NextNo as the next session number and as a
' year-month-day digit string, and close any running StockLink before handing over.
Imports System.Windows.Forms.ListViewItem
Imports System.ServiceProcess
Imports System.Math
Imports EposDatabase.cGlobalOptions


Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Fields"
#End Region

#Region "Private Methods"

#Region "Journal Item Info"
    ''' <summary>
    ''' Shows a modal two-column list of label and value rows for the selected transaction line, for
    ''' inspection only, since nothing on the item is changed. The selected journal row's VisibleKey
    ''' locates the line in objTrans. A missing journal, no selection, a missing transaction or no
    ''' matching line each return the same "No Item Selected" error.
    ''' </summary>
    Private Function JournalItemInfo_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        ' Assigning Nothing resets every field of the structure to its default. The two strings
        ' are then set to empty so callers get empty text rather than Nothing when nothing goes
        ' wrong.
        Dim objRetData As KEYRETURN_STRUCT = Nothing
        objRetData.szText = String.Empty
        objRetData.szJournalText = String.Empty

        Dim objSelectedJournalItem As CustomControl.CustomJournal.CJournalItem = Nothing
        If objJournal IsNot Nothing Then
            objSelectedJournalItem = objJournal.SelectedItem
        End If

        ' A Nothing journal and a journal with no selected row both reach this branch with the
        ' same message.
        If objSelectedJournalItem Is Nothing Then
            objRetData.szText = EposDatabase.cUsrTxt.Txt("No Item Selected")
            objRetData.iRetCode = eNumRetCode.ResultError
        Else
            Dim objItem As EposDatabase.cTransItem = Nothing
            ' The lookup uses the journal row's VisibleKey. A missing transaction or a key with no
            ' matching line leaves objItem as Nothing, so control goes to the Else branch below.
            If objTrans IsNot Nothing Then objItem = objTrans.Item(objSelectedJournalItem.VisibleKey)
            If objItem IsNot Nothing Then
                Dim objList As New frmListSelection
                ' The item description fills the #1 placeholder of the translated title text.
                objList.Title = EposDatabase.cUsrTxt.Txt("Info For Item #1", objItem.Description)
                objList.AddCol(1, "XXXXXXXXXXXXXXXXXXX", "")
                objList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "")
                ' Headers are hidden because every row carries its own label in column 1 and its
                ' value in column 2.
                objList.ShowHeaders = False
                objList.ItemPadding(14)

                ' A fresh row object is created for each field and handed to AddItem before the
                ' variable is pointed at the next new instance, so no two rows share an object.
                ' Values are passed to SetItem as they come from the item, so how numbers, dates
                ' and flags appear depends on SetItem.
                Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Line Type")
                objListItem.SetItem(2, 1, objItem.LineType)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Qty")
                objListItem.SetItem(2, 1, objItem.Quantity)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Offset")
                objListItem.SetItem(2, 1, objItem.Offset)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Stock Qty")
                objListItem.SetItem(2, 1, objItem.StockQuantity)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Total Value")
                objListItem.SetItem(2, 1, objItem.TotalValue)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Date")
                objListItem.SetItem(2, 1, objItem.DateSold)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Time")
                objListItem.SetItem(2, 1, objItem.TimeSold)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Clerk")
                objListItem.SetItem(2, 1, objItem.ClerkSoldItem)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Terminal")
                objListItem.SetItem(2, 1, objItem.EcrSoldItem)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Business Date")
                objListItem.SetItem(2, 1, objItem.BusDateSold)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Discount")
                ' The row shows whatever Discount returns when called with False.
                objListItem.SetItem(2, 1, objItem.Discount(False))
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, " IS Service Charge")
                objListItem.SetItem(2, 1, objItem.IsServiceCharge)
                objList.AddItem(objListItem)

                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Has Condiments")
                objListItem.SetItem(2, 1, objItem.HasCondiments)
                objList.AddItem(objListItem)

                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Item Adjusted")
                objListItem.SetItem(2, 1, objItem.ItemHasBeenAdjusted)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Does Not Affect Qty")
                objListItem.SetItem(2, 1, objItem.DoesNotEffectQty)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "KP Description")
                objListItem.SetItem(2, 1, objItem.KPDescription)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "KP Send Qty")
                objListItem.SetItem(2, 1, objItem.KPSendQty)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "KV Send Qty")
                objListItem.SetItem(2, 1, objItem.KVSendQty)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Last Bill Print")
                objListItem.SetItem(2, 1, objItem.LastBillPrintTime)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Line Sales Mode")
                objListItem.SetItem(2, 1, objItem.LineSalesMode)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Line Sales Type")
                objListItem.SetItem(2, 1, objItem.LineSalesType)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Primary Group")
                objListItem.SetItem(2, 1, objItem.PrimaryGroup)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Major Group")
                objListItem.SetItem(2, 1, objItem.MajorGroup)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Sales Group")
                objListItem.SetItem(2, 1, objItem.SalesGroup)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Media Base Value")
                objListItem.SetItem(2, 1, objItem.MediaBaseValue)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Modifier")
                objListItem.SetItem(2, 1, objItem.ModifierNo)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Weight")
                objListItem.SetItem(2, 1, objItem.PluWeight)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Posted To Room")
                objListItem.SetItem(2, 1, objItem.PostedToRoom)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "PriceLevel")
                objListItem.SetItem(2, 1, objItem.PriceLevel)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Printer Group")
                objListItem.SetItem(2, 1, objItem.PrinterGroup)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Seating Area")
                objListItem.SetItem(2, 1, objItem.SeatingArea)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Stored")
                objListItem.SetItem(2, 1, objItem.Stored)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Credit Type")
                objListItem.SetItem(2, 1, objItem.CreditType)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Total Tax")
                objListItem.SetItem(2, 1, objItem.TotalTax)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Key")
                objListItem.SetItem(2, 1, objItem.Key)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "LineKey")
                objListItem.SetItem(2, 1, objItem.LineKey)
                objList.AddItem(objListItem)

                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Linked LineKey")
                objListItem.SetItem(2, 1, objItem.LinkedItemKey)
                objList.AddItem(objListItem)

                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Pepper LineKey")
                objListItem.SetItem(2, 1, objItem.PepperLineKey)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Adjusted Times")
                objListItem.SetItem(2, 1, objItem.AdjustedTimes)
                objList.AddItem(objListItem)
                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                objListItem.SetItem(1, 1, "Bonus Points")
                objListItem.SetItem(2, 1, objItem.BonusPoints)
                objList.AddItem(objListItem)

                ' Each non-null tax rate on the line adds three rows (total, sub and net),
                ' labelled with the rate's description, so two rates give six rows. Nothing
                ' entries in Taxes.Items are skipped.
                If objItem.Taxes IsNot Nothing Then
                    For Each objtax As EposDatabase.cTaxRatesRec In objItem.Taxes.Items
                        If objtax IsNot Nothing Then
                            objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                            objListItem.SetItem(1, 1, objtax.Description & " Total")
                            objListItem.SetItem(2, 1, objtax.TotalTax)
                            objList.AddItem(objListItem)
                            objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                            objListItem.SetItem(1, 1, objtax.Description & " Sub")
                            objListItem.SetItem(2, 1, objtax.TotalTaxSub)
                            objList.AddItem(objListItem)
                            objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                            objListItem.SetItem(1, 1, objtax.Description & " Net")
                            objListItem.SetItem(2, 1, objtax.TotalNet)
                            objList.AddItem(objListItem)
                        End If
                    Next
                End If
                ' One "In Basket" row is added per basket number, so an item in three baskets
                ' shows three rows with the same label.
                If objItem.AssignedBaskets IsNot Nothing Then
                    For Each iBa As Integer In objItem.AssignedBaskets
                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, "In Basket")
                        objListItem.SetItem(2, 1, iBa)
                        objList.AddItem(objListItem)
                    Next
                End If

                ' Each adjustment entry adds five rows. The first label carries the adjustment
                ' number, and the next four start with a space so they read as belonging to it.
                If objItem.AdjustMentKeys IsNot Nothing Then
                    For Each objAdj As EposDatabase.cAdjustmentTotal In objItem.AdjustMentKeys.Items
                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, "ADJ PLU Disc AdjNo:" & objAdj.lAdjustMentNo)
                        objListItem.SetItem(2, 1, objAdj.dValue)
                        objList.AddItem(objListItem)
                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, " ADJ Corrected")
                        objListItem.SetItem(2, 1, objAdj.bCorrected)
                        objList.AddItem(objListItem)

                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, " ADJ Line Key")
                        objListItem.SetItem(2, 1, objAdj.lLineKey)
                        objList.AddItem(objListItem)
                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, " ADJ PluDiscLineGUID")
                        objListItem.SetItem(2, 1, objAdj.PluDiscLineGUID)
                        objList.AddItem(objListItem)
                        objListItem = New CustomControl.RoundedListview.RoundedListViewItem()
                        objListItem.SetItem(1, 1, " Adjustment LineKey")
                        objListItem.SetItem(2, 1, objAdj.szKey)
                        objList.AddItem(objListItem)
                    Next
                End If
                ' The dialog result is not read. OK and Cancel both just close the list, and the
                ' function returns the structure with empty text and an unchanged return code.
                objList.ShowOkCancelKeys = True
                ' The list is shown modally with the engine's base form as owner, so the handler
                ' waits here until the list is closed, then disposes of the form.
                objList.ShowDialog(m_ObjBaseForm)
                objList.Dispose()
                objList = Nothing
            Else
                objRetData.szText = EposDatabase.cUsrTxt.Txt("No Item Selected")
                objRetData.iRetCode = eNumRetCode.ResultError
            End If
        End If
        Return objRetData
    End Function
#End Region

#Region "StockLink EndOfDay"
    ''' <summary>
    ''' Runs StockLink's end of day. It reads the session counter and business date from StockLink's
    ''' Control table and shows them for confirmation. It then closes any running StockLink,
    ''' launches StockLink.exe with -EODPOSLINK, and rereads the business date to report the new
    ''' one.
    ''' </summary>
    Private Function StockLinkEndOfDay_Function(objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetData As KEYRETURN_STRUCT = Nothing
        objRetData.szText = String.Empty
        objRetData.szJournalText = String.Empty

        ' A single record set, built from the StockLink connection settings in the global options,
        ' is opened and closed once for each Control query.
        Dim objRec2 As EposDatabase.cStockLinkRecordSet = New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        Dim lSession As Long = 0

        Dim szBusDate As String = String.Empty

        Dim dTmpDate As Date
        Dim iBusinessYear As Integer
        Dim iBusinessDay As Integer
        Dim iBusinessMonth As Integer

        ' NextNo on the Session row is taken as the next session number. A missing row is treated
        ' as NextNo 1, which the confirmation below shows as zero sessions run.
        If objRec2.Open("Select * From Control Where SeqType='Session'") Then
            If Not objRec2.EOF Then
                lSession = objRec2.Fields("NextNo")
            Else
                lSession = 1
            End If
            ' Only values below 1 stop the run. A value of 0 is reported as a communication
            ' failure and a negative value as no sessions for the day. A value of 1 or more
            ' continues.
            If lSession < 1 Then
                If lSession = 0 Then
                    objRetData.szText = EposDatabase.cUsrTxt.Txt("Cannot Communicate To StockLink")
                Else
                    objRetData.szText = EposDatabase.cUsrTxt.Txt("No Sessions Have Been Run For This Day")
                End If
                objRetData.iRetCode = eNumRetCode.ResultError
                ' Every error path in the StockLink handlers sets bResetFunctionBarPage to False.
                ' The success paths never set it, so it keeps its default.
                objRetData.bResetFunctionBarPage = False
            End If
        Else
            objRetData.bResetFunctionBarPage = False
            objRetData.iRetCode = eNumRetCode.ResultError
            ' A failed open appends the record set's last error text to the message.
            objRetData.szText = "Failed To Open StockLink.exe Control Table: " & objRec2.GetLastError
        End If
        ' Close runs on both the success and failure paths before the same object is reopened for
        ' the BusDate query.
        objRec2.Close()

        If objRetData.iRetCode = eNumRetCode.ResultOK Then
            ' The BusDate row's NextNo holds year, month and day digits. Without a row, the
            ' terminal's own business date is built in the same shape, with month and day padded
            ' to two digits, so month 3 becomes "03".
            If objRec2.Open("Select * From Control Where SeqType='BusDate'") Then
                If Not objRec2.EOF Then
                    szBusDate = objRec2.Fields("NextNo")
                Else
                    szBusDate = gblOptions.cThisECR.BusinessDate.Year & gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0"c) & gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0"c)
                End If
                ' A Nothing field value is turned into an empty string so that the Length test
                ' cannot throw. An empty date is then reported as "Failed To Get Date".
                If szBusDate Is Nothing Then szBusDate = String.Empty
                If szBusDate.Length = 0 Then
                    objRetData.bResetFunctionBarPage = False
                    objRetData.iRetCode = eNumRetCode.ResultError
                    objRetData.szText = EposDatabase.cUsrTxt.Txt("Failed To Get Date")
                End If
            Else
                objRetData.bResetFunctionBarPage = False
                objRetData.iRetCode = eNumRetCode.ResultError
                objRetData.szText = EposDatabase.cUsrTxt.Txt("Failed To Open StockLink.exe Control Table: #1", objRec2.GetLastError)
            End If
            objRec2.Close()
        End If
        ' With an empty date string, the confirmation and the run are skipped.
        If objRetData.iRetCode = eNumRetCode.ResultOK AndAlso szBusDate.Length > 0 Then
            ' Characters 1-4 give the year, 5-6 the month and 7-8 the day, with the day passed
            ' first to MakeDate. Val returns 0 for text that is not numeric, so a malformed string
            ' reaches MakeDate as zero parts.
            iBusinessYear = CInt(Val(Mid(szBusDate, 1, 4)))
            iBusinessDay = CInt(Val(Mid(szBusDate, 7, 2)))
            iBusinessMonth = CInt(Val(Mid(szBusDate, 5, 2)))
            dTmpDate = EposDatabase.cUtilities.MakeDate(iBusinessDay, iBusinessMonth, iBusinessYear)

            Dim szText As String = String.Empty
            szText = szText & EposDatabase.cUsrTxt.Txt("Current Business Day") & " " & EposDatabase.cUtilities.FormatDateString(dTmpDate, False, "/") & vbNewLine
            ' The count shown is lSession - 1 because NextNo is the number of the session that
            ' would come next. For example, NextNo 4 shows 3 sessions.
            szText = szText & "Number Of Sessions: " & lSession - 1 & vbNewLine
            szText = szText & "Are You Sure You Want To Run The End Of Day ?"

            ' The run proceeds only when the first button (OK) is returned. Any other result ends
            ' the function with the unchanged result and no message.
            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("End Of Day"), szText, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                Dim szToFolder As String = String.Empty
                ' StockLink.exe is appended directly to StockLinkFolder, so the folder value has
                ' to end with a path separator for the path to be valid.
                szToFolder = StockLinkFolder & "StockLink.exe"
                ' An empty StockLinkFolder gives "Invalid Folder". That message shows the database
                ' path with \StockLink.exe appended.
                If Not String.IsNullOrEmpty(StockLinkFolder) Then
                    Dim objRun As New cRunProgram
                    ' Any StockLink instance that is already running is closed before the
                    ' end-of-day run is launched.
                    cSendMessage.KillApp("StockLink")

                    'Run StockLink.Exe -EODPosLink
                    Dim objResult As cRunProgram.cRunProgramResult = objRun.RunProgram(gblOptions.szAppPath, szToFolder, "-EODPOSLINK", Nothing, cRunProgram.eWindowStyle.Normal, String.Empty, False, False)
                    ' If the launch fails, the runner's error text becomes the result message with
                    ' ResultError. On success the handler waits for the program before reading the
                    ' date again.
                    If objResult.m_bOK = True Then
                        ' The handler waits here before rereading the Control table, so the
                        ' business date written by the end-of-day run can be picked up.
                        objRun.WaitForClose(3)
                        'Check StockLink RecordSet BusinessDate

                        szBusDate = String.Empty
                        ' If this reopen fails, szBusDate stays empty and no completion message
                        ' appears, but the result still carries no error.
                        If objRec2.Open("Select * From Control Where SeqType='BusDate'") Then
                            If Not objRec2.EOF Then
                                szBusDate = objRec2.Fields("NextNo")
                            Else
                                'If no bus date set then set to this devices current Business date
                                szBusDate = gblOptions.cThisECR.BusinessDate.Year & gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0"c) & gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0"c)
                            End If
                        End If
                        objRec2.Close()

                        ' The new date is parsed with the same character positions as before the
                        ' run and shown in a popup. Nothing is written back to the terminal's own
                        ' business date here.
                        If szBusDate.Length > 0 Then
                            iBusinessYear = CInt(Val(Mid(szBusDate, 1, 4)))
                            iBusinessDay = CInt(Val(Mid(szBusDate, 7, 2)))
                            iBusinessMonth = CInt(Val(Mid(szBusDate, 5, 2)))
                            dTmpDate = EposDatabase.cUtilities.MakeDate(iBusinessDay, iBusinessMonth, iBusinessYear)
                            SafeShowMsgBox("End Of Day", "End Of Day Complete Business Date Is Now " & EposDatabase.cUtilities.FormatDateString(dTmpDate, False, "/"), 20, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        objRetData.szText = objResult.m_szError
                        objRetData.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    objRetData.szText = EposDatabase.cUsrTxt.Txt("Invalid Folder") & vbNewLine & EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath & "\StockLink.exe"
                    objRetData.iRetCode = eNumRetCode.ResultError
                End If
            End If
        End If
        Return objRetData
    End Function
#End Region

#Region "StockLink EndOfSession"
    ''' <summary>
    ''' Starts a StockLink end of session. It checks the StockLink path and that this terminal's
    ''' location code exists in StockLink, then reads the session number and business date. It lets
    ''' the user pick terminals and warns about any that are not online in StockLink for this
    ''' location. After confirmation it closes StockLink and passes the chosen terminals, session
    ''' and date to frmEndOfSession.
    ''' </summary>
    Private Function StockLinkEndOfSession_Function(objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetData As KEYRETURN_STRUCT = Nothing
        objRetData.szText = String.Empty
        objRetData.szJournalText = String.Empty

        'Check StockLink Is Setup
        If EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath.Length = 0 Then
            objRetData.bResetFunctionBarPage = False
            objRetData.iRetCode = eNumRetCode.ResultError
            objRetData.szText = EposDatabase.cUsrTxt.Txt("Invalid StockLink Database Path")
        Else
            Dim objRec2 As EposDatabase.cStockLinkRecordSet
            objRec2 = New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            Dim bOK As Boolean = False
            ' Single quotes in the location code are doubled so the code stays inside its SQL
            ' literal, so A'B is sent as 'A''B'. The location counts as valid only if the query
            ' returns at least one row.
            If objRec2.Open("Select * From Location Where Code='" & Replace(EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode, "'", "''") & "'") Then
                If Not objRec2.EOF Then
                    bOK = True
                End If
            Else
                objRetData.bResetFunctionBarPage = False
                objRetData.iRetCode = eNumRetCode.ResultError
                objRetData.szText = EposDatabase.cUsrTxt.Txt("Failed To Open StockLink Database") & " " & objRec2.GetLastError
            End If
            objRec2.Close()
            ' This check applies only when the query opened. A missing location row then becomes
            ' "Invalid StockLink Location Code".
            If objRetData.iRetCode = eNumRetCode.ResultOK Then
                If bOK = False Then
                    objRetData.bResetFunctionBarPage = False
                    objRetData.iRetCode = eNumRetCode.ResultError
                    objRetData.szText = EposDatabase.cUsrTxt.Txt("Invalid StockLink Location Code")
                Else
                    objRetData.iRetCode = eNumRetCode.ResultOK
                End If
            End If
        End If

        If objRetData.iRetCode = eNumRetCode.ResultOK Then
            Dim objRec4 As EposDatabase.cStockLinkRecordSet = New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            Dim lSession As Long = 0
            Dim szBusDate As String = String.Empty
            Dim lTrans As ArrayList = Nothing
            Dim dTmpDate As Date
            Dim iBusinessYear As Integer
            Dim iBusinessDay As Integer
            Dim iBusinessMonth As Integer

            ' Unlike the end-of-day handler, failed opens are not reported at once. A failed
            ' Session read leaves lSession at 0, which the Else branch at the end reports as a
            ' communication failure. A failed BusDate read leaves szBusDate empty, which skips the
            ' rest and returns without an error.
            If objRec4.Open("Select * From Control Where SeqType='Session'") Then
                If Not objRec4.EOF Then
                    lSession = objRec4.Fields("NextNo")
                Else
                    lSession = 1
                End If
            End If
            objRec4.Close()
            If objRec4.Open("Select * From Control Where SeqType='BusDate'") Then
                If Not objRec4.EOF Then
                    szBusDate = objRec4.Fields("NextNo")
                Else
                    szBusDate = gblOptions.cThisECR.BusinessDate.Year & gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0"c) & gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0"c)
                End If
            End If
            objRec4.Close()
            If lSession > 0 Then
                If szBusDate.Length > 0 Then
                    ' These are the same year, month and day character positions used by the
                    ' end-of-day handler.
                    iBusinessYear = CInt(Val(Mid(szBusDate, 1, 4)))
                    iBusinessDay = CInt(Val(Mid(szBusDate, 7, 2)))
                    iBusinessMonth = CInt(Val(Mid(szBusDate, 5, 2)))
                    dTmpDate = EposDatabase.cUtilities.MakeDate(iBusinessDay, iBusinessMonth, iBusinessYear)
                    ' The date is compared with Date.Now, so a StockLink business date ahead of
                    ' this terminal's clock stops the session with an error.
                    If dTmpDate > Date.Now Then
                        objRetData.iRetCode = eNumRetCode.ResultError
                        objRetData.szText = EposDatabase.cUsrTxt.Txt("Business Date Cannot Be After") & " " & EposDatabase.cUtilities.FormatDateString(Date.Now, False, "/")
                        objRetData.bResetFunctionBarPage = False
                    Else
                        ' The enquiry lists terminals for selection. SelectAll toggles every entry
                        ' on before display, and ItemMustBeSelected requires at least one to stay
                        ' chosen.
                        Dim objEnquiry As frmEnquiry = New frmEnquiry(frmEnquiry.eEnquiryType.eEcrsAndALL, gblOptions.cThisECR, -1, -1, True, False, Nothing)
                        objEnquiry.ItemMustBeSelected = True
                        objEnquiry.TopMost = True
                        Call objEnquiry.SelectAll()
                        objEnquiry.ShowDialog(m_ObjBaseForm)
                        ' Cancel leaves lTrans as Nothing, which ends the handler quietly with no
                        ' error. Otherwise the toggled rows are the chosen terminals.
                        If objEnquiry.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                            lTrans = Nothing
                        Else
                            lTrans = objEnquiry.GetToggledItems
                        End If
                        objEnquiry.Dispose()
                        objEnquiry = Nothing
                        If lTrans IsNot Nothing Then
                            Dim objRec5 As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                            ' The hashtable is used as a set of till numbers that are online at
                            ' this location. Only the keys matter, since the values are Nothing,
                            ' and ContainsKey guards Add because Add throws on a duplicate key.
                            Dim htTills As New Hashtable
                            If objRec5.Open("Select * From Tills Where Location='" & Replace(EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode, "'", "''") & "' AND TILLONLINE='Y'") Then
                                Do Until objRec5.EOF
                                    ' TillNo is stored as Long, and ItemData is converted to Long
                                    ' below. Both sides must be boxed as the same type, because a
                                    ' boxed Integer and a boxed Long are not equal Hashtable keys.
                                    Dim lVal As Long = objRec5.Fields("TillNo")
                                    If htTills.ContainsKey(lVal) = False Then
                                        htTills.Add(lVal, Nothing)
                                    End If
                                    objRec5.MoveNext()
                                Loop
                            End If
                            objRec5.Close()
                            ' Each chosen terminal that is not online here gets its own warning
                            ' popup, but the run is not stopped and all chosen terminals still go
                            ' to frmEndOfSession. If the Tills query fails to open, the set is
                            ' empty and every terminal is warned about.
                            For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In lTrans
                                Dim lVal As Long = objItem.ItemData
                                If htTills.ContainsKey(lVal) = False Then
                                    SafeShowMsgBox("Error", "Terminal " & lVal & " Not Active In StockLink", 20, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                            Next

                            Dim sEndMsg As String = String.Empty
                            sEndMsg = sEndMsg & EposDatabase.cUsrTxt.Txt("Business Date") & " " & EposDatabase.cUtilities.FormatDateString(dTmpDate, False, "/") & vbNewLine
                            sEndMsg = sEndMsg & EposDatabase.cUsrTxt.Txt("Current Session") & " " & lSession & vbNewLine
                            sEndMsg = sEndMsg & EposDatabase.cUsrTxt.Txt("Continue")
                            ' The prompt shows the business date and NextNo itself as the current
                            ' session, not minus one as in the end-of-day count. The run continues
                            ' only on OK.
                            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("End Of Session"), sEndMsg, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                ' StockLink is closed before the end-of-session form opens. The
                                ' form receives the chosen terminal rows, the session number and
                                ' the business date.
                                Call cSendMessage.KillApp("StockLink")
                                Dim objFrm As New frmEndOfSession(lTrans, lSession, dTmpDate)
                                objFrm.ShowDialog(m_ObjBaseForm)
                                objFrm.Dispose()
                            End If
                        End If
                    End If
                End If
            Else
                objRetData.iRetCode = eNumRetCode.ResultError
                objRetData.szText = EposDatabase.cUsrTxt.Txt("Cannot Communicate To StockLink")
                objRetData.bResetFunctionBarPage = False
            End If
        End If
        ' Cancelling any dialog, or finishing the form, returns without an error. Errors come only
        ' from the checks above.
        Return objRetData
    End Function
#End Region

#End Region
End Class
