' Shows the guests currently seated and checked in, fetched over the tracking connection, either
' one row per guest or as unit totals per group. Load picks the guest layout and builds the list,
' and a timer rebuilds it every 30 seconds. Pressing OK or double-clicking a guest row asks for
' confirmation, marks that booking Departed, drops the row, recalculates the footer and capacity
' labels, and appends a check-out line to the sales file. The print button sends the listed guests
' and their units to the receipt printer, and CloseForm stops and disposes the timer.
Imports EposComms.cTCPClient2
Imports CustomControl.RoundedListview
Imports EposDatabase
Public Class frmPlayLinkView

    ''' <summary>
    ''' Picks the layout InitList builds and whether DoOnItem acts on a row; Load sets it to
    ''' eCurrentCustomers, and nothing else shown changes it.
    ''' </summary>
    Private m_eCurrentFilter As eFilterOption = eFilterOption.eUnknown
    Private m_objButtonSelectedItem As RoundedListViewItem = Nothing
    Private m_iCurrentSession As Integer
    ''' <summary>
    ''' Declared WithEvents so the Tick handler below is wired to it; Load starts it and CloseForm
    ''' tears it down.
    ''' </summary>
    Private WithEvents m_objRefreshTimer As New System.Windows.Forms.Timer

#Region "Enumns"
    Enum eFilterOption
        eUnknown
        eCurrentCustomers
        eCurrentTotals
    End Enum
#End Region

    ''' <summary>
    ''' Joins title, first name and last name with single spaces, skipping any part that is Nothing
    ''' or empty, so no doubled or trailing spaces appear; for example, a blank title with "Ann" and
    ''' "Lee" gives "Ann Lee", and all parts blank gives an empty string.
    ''' </summary>
    Private Function FormatGuestName(ByVal objRec As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec) As String
        Dim szName As String = String.Empty

        If objRec.m_szTitle IsNot Nothing AndAlso objRec.m_szTitle.Length > 0 Then
            If szName.Length > 0 Then
                szName &= " "
            End If
            szName &= objRec.m_szTitle
        End If
        If objRec.m_szFirstName IsNot Nothing AndAlso objRec.m_szFirstName.Length > 0 Then
            If szName.Length > 0 Then
                szName &= " "
            End If
            szName &= objRec.m_szFirstName
        End If
        If objRec.m_szLastName IsNot Nothing AndAlso objRec.m_szLastName.Length > 0 Then
            If szName.Length > 0 Then
                szName &= " "
            End If
            szName &= objRec.m_szLastName
        End If

        Return szName
    End Function

    ''' <summary>
    ''' Re-adds the units of every row still in the list, so it reflects removals made by DoOnItem
    ''' without a server round trip; each row's ItemData must be a booking record, as in the guest
    ''' layout, or the CType fails.
    ''' </summary>
    Private Function CalcTotal() As EposDatabase.cReportTotalsRec
        Dim objTotal As New EposDatabase.cReportTotalsRec

        For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In Me.RoundedListview1.Items

            Dim objGuestRec = CType(objItem.ItemData, EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec)
            objTotal.RepQuantity += objGuestRec.m_iTotalUnits

        Next

        Return objTotal
    End Function

    Private Sub InitList()
        Dim cGuests As cTracking.cGetPlayLinkGuestsResult

        ' Columns and rows are cleared every time, so each timer tick rebuilds the whole view from
        ' scratch.
        Me.RoundedListview1.ClearCols()
        Me.RoundedListview1.ClearItems()

        Dim objTrack As New cTracking
        Dim objGuestRec As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec
        Dim objItem As RoundedListViewItem

        ' Only bookings in the SeatedCheckedIn status are requested for this terminal.
        cGuests = objTrack.GetPlayLinkCheckins(EposDatabase.cPlayLinkBookingsHead.eStatus.SeatedCheckedIn, mainModule.gblOptions.cThisECR)

        Dim objList As New ArrayList

        If cGuests IsNot Nothing Then
            ' On a reported error the message goes to Prompt and objList stays empty, so the
            ' chosen layout still builds its columns and footer with no guest rows.
            If cGuests.m_bError = True Then
                Prompt = cGuests.m_szError
            Else
                If cGuests.m_arrRecords IsNot Nothing Then
                    If cGuests.m_arrRecords.Length > 0 Then
                        ' Each check-in result holds its own array of bookings; these are
                        ' flattened into one list, skipping Nothing entries at both levels.
                        For Each objCheckIn As EposComms.cTCPClient2.cPlayLinkCheckinRec In cGuests.m_arrRecords
                            If objCheckIn IsNot Nothing AndAlso objCheckIn.m_arrRecords IsNot Nothing Then
                                For Each objBooking As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec In objCheckIn.m_arrRecords
                                    If objBooking IsNot Nothing Then
                                        objList.Add(objBooking)
                                    End If
                                Next
                            End If
                        Next
                        If objList.Count > 0 Then
                            Dim objCompare As New EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec

                            ' ArrayList.Sort takes an IComparer, so a blank booking record is
                            ' passed as the comparer that sets the row order.
                            objList.Sort(objCompare)
                        Else
                            Me.RoundedListview1.NoRecordsText = "No Customers Checked In"
                        End If
                    Else
                        Me.RoundedListview1.NoRecordsText = "No Customers Checked In"
                    End If
                Else
                    Me.RoundedListview1.NoRecordsText = "No Customers Checked In"
                End If

            End If
        End If

        ' The tracking connection is closed once the fetch is done, whether or not it succeeded,
        ' before any list building starts.
        objTrack.Disconnect()

        Dim objTimeSlots As New EposDatabase.cPlayLinkTimeSlots
        Dim objAreas As New EposDatabase.cPlayLinkAreas
        Dim objArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec

        Select Case m_eCurrentFilter
            Case eFilterOption.eCurrentCustomers
                Dim objTotal As New cReportTotalsRec
                Dim objSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot

                ' The X strings are width templates for the columns, and the unit column title
                ' comes from the global options.
                Me.RoundedListview1.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")
                Me.RoundedListview1.AddCol(2, 1, "XX:XX:XXX", StringAlignment.Center, "Arrived")
                Me.RoundedListview1.AddCol(3, 1, "RemainingXX", StringAlignment.Center, "Remaining")
                Me.RoundedListview1.AddCol(4, 1, "XXXX", StringAlignment.Center, "Band")
                Me.RoundedListview1.AddCol(5, 1, "XXXXXX", StringAlignment.Center, cGlobalOptions.GetOption.PlayLinkUnitDescription)
                Me.RoundedListview1.AddCol(6, 1, "XXXXXXXXXXXXXX", StringAlignment.Near, "Area")
                Me.RoundedListview1.ShowHeaders = True
                Me.RoundedListview1.ShowOkCancelKeys = True
                Me.RoundedListview1.ShowFooters = True

                For Each objGuestRec In objList

                    ' Time left is arrival plus play duration minus now; for example, arriving at
                    ' 10:00 with 90 minutes and now at 11:05:30 gives 24.5 minutes.
                    Dim objLeaving As TimeSpan = objGuestRec.m_dtArriveTime.AddMinutes(objGuestRec.m_iPlayDurationMin) - DateTime.Now
                    Dim iLeavingMinutes As Integer

                    Try
                        ' Round to one decimal, then CInt rounds halves to even, so 24.5 shows as
                        ' 24; a failed conversion falls back to 0, and overdue guests are clamped
                        ' to 0 below.
                        iLeavingMinutes = CInt(System.Math.Round(objLeaving.TotalMinutes, 1))
                    Catch ex As Exception
                        iLeavingMinutes = 0
                    End Try
                    If iLeavingMinutes < 0 Then
                        iLeavingMinutes = 0
                    End If

                    ' The footer total is built in the same pass as the rows, so it covers exactly
                    ' the guests listed.
                    objTotal.RepQuantity += objGuestRec.m_iTotalUnits

                    objItem = New RoundedListViewItem

                    objItem.SetItem(1, 1, FormatGuestName(objGuestRec))
                    ' Builds a zero-padded HH:MM:SS string, so a guest arriving at 9:05:03 shows
                    ' "09:05:03".
                    objItem.SetItem(2, 1, objGuestRec.m_dtArriveTime.Hour.ToString().PadLeft(2, "0"c) + ":" + objGuestRec.m_dtArriveTime.Minute.ToString().PadLeft(2, "0"c) + ":" + objGuestRec.m_dtArriveTime.Second.ToString().PadLeft(2, "0"c))

                    ' A play duration of 0 or less leaves the Remaining cell blank rather than
                    ' showing 0.
                    If objGuestRec.m_iPlayDurationMin > 0 Then
                        objItem.SetItem(3, 1, iLeavingMinutes)
                    Else
                        objItem.SetItem(3, 1, String.Empty)
                    End If
                    objSlot = objTimeSlots.GetBand(objGuestRec.m_iStartTimeBand)
                    If Not objSlot Is Nothing Then
                        ' A colour whose ARGB value is 0 is treated as having no colour, so the
                        ' band number is shown instead of a colour swatch.
                        If objSlot.m_objColour.ToArgb = 0 Then
                            objItem.SetItem(4, 1, objSlot.m_iBandNo)
                        Else
                            objItem.SetItem(4, 1, objSlot.m_objColour)
                        End If
                    Else
                        objItem.SetItem(4, 1, String.Empty)
                    End If

                    ' The row flashes once the clamped remaining time reaches 0, that is, when the
                    ' session is up or overdue; timeless bookings never flash.
                    If objGuestRec.m_iPlayDurationMin > 0 Then
                        If iLeavingMinutes < 1 Then
                            objItem.FlashLine = True
                        Else
                            objItem.FlashLine = False
                        End If
                    Else
                        objItem.FlashLine = False
                    End If

                    objItem.SetItem(5, 1, objGuestRec.m_iTotalUnits)
                    ' Areas are only looked up for positive area numbers, and with no area the
                    ' Area cell is left unset.
                    If objGuestRec.m_iBookingArea > 0 Then
                        objArea = objAreas.FindCache(objGuestRec.m_iBookingArea)
                    Else
                        objArea = Nothing
                    End If
                    If Not objArea Is Nothing Then
                        objItem.SetItem(6, 1, objArea.Description)
                    End If

                    ' The booking record is kept on the row so DoOnItem, CalcTotal and printing
                    ' can read it back.
                    objItem.ItemData = objGuestRec
                    Me.RoundedListview1.AddItem(objItem)

                Next

                objItem = New RoundedListViewItem

                objItem.SetItem(1, 1, "TOTAL:")
                objItem.SetItem(2, 1, "")
                objItem.SetItem(3, 1, "")
                objItem.SetItem(4, 1, "")
                objItem.SetItem(5, 1, objTotal.RepQuantity)
                Me.RoundedListview1.AddFooterItem(objItem)

                'Update the footer text
                Dim dPercent As Double = 0
                ' The percentage is only computed for a nonzero capacity, to avoid dividing by
                ' zero.
                If cGlobalOptions.GetOption.PlayLinkMaxCapacity <> 0 Then
                    dPercent = (objTotal.RepQuantity / cGlobalOptions.GetOption.PlayLinkMaxCapacity) * 100
                End If

                Me.lblCapacity.Text = CStr(cGlobalOptions.GetOption.PlayLinkMaxCapacity)
                Me.lblCurrent.Text = CStr(objTotal.RepQuantity)
                ' With capacity 120 and 45 units present, Available shows 75 and Percent shows 38,
                ' since 37.5 rounds half to even; with no positive capacity, the available and
                ' percent labels and their captions are hidden instead.
                If cGlobalOptions.GetOption.PlayLinkMaxCapacity > 0 Then
                    Me.lblAvailable.Text = CStr(cGlobalOptions.GetOption.PlayLinkMaxCapacity - objTotal.RepQuantity)
                    Me.lblPercent.Text = CStr(System.Math.Round(dPercent, 0))
                Else
                    Me.lblAvailable.Visible = False
                    Me.lblPercent.Visible = False
                    Me.Label2.Visible = False
                    Me.Label3.Visible = False
                End If
            Case eFilterOption.eCurrentTotals
                Dim objTotal As cReportTotalsRec

                Me.RoundedListview1.AddCol(1, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXX", StringAlignment.Near, "Total")
                Me.RoundedListview1.AddCol(3, 1, "XXXXXXXXX", StringAlignment.Near, "Departing")
                Me.RoundedListview1.AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "Capacity")
                Me.RoundedListview1.AddCol(5, 1, "XXXXXXXXX", StringAlignment.Near, "%")

                Me.RoundedListview1.ShowHeaders = True
                Me.RoundedListview1.ShowFooters = True
                Me.RoundedListview1.ShowOkCancelKeys = True

                Dim objList2 As New ArrayList
                Dim cGroup As EposDatabase.cPlayLinkGroups

                cGroup = New EposDatabase.cPlayLinkGroups
                ' Each group, in Offset order, becomes one totals row whose ReportOffset is the
                ' group Offset that guests are matched on.
                If cGroup.Open("Select * From " + cGroup.TableName + " Order By Offset", False) = True Then
                    While cGroup.EOF = False
                        objTotal = New cReportTotalsRec
                        objTotal.JournalText = cGroup.StringValue("Description")
                        objTotal.ReportOffset = cGroup.LongValue("Offset")
                        objList2.Add(objTotal)
                        cGroup.MoveNext()
                    End While
                End If
                ' Close is called even when Open failed.
                cGroup.Close()

                For Each objGuestRec In objList

                    Dim objLeaving As TimeSpan = objGuestRec.m_dtArriveTime.AddMinutes(objGuestRec.m_iPlayDurationMin) - DateTime.Now
                    Dim iLeavingMinutes As Integer

                    Try
                        iLeavingMinutes = CInt(System.Math.Round(objLeaving.TotalMinutes, 1))
                    Catch ex As Exception
                        iLeavingMinutes = 0
                    End Try
                    If iLeavingMinutes < 0 Then
                        iLeavingMinutes = 0
                    End If

                    Dim iIndex As Integer = -1

                    ' A guest is counted under the group whose Offset equals the booking's area
                    ' number, and guests with no matching group are left out of every row; for
                    ' example, a guest in area 2 with 3 units adds 3 to the group with Offset 2.
                    For i As Int32 = 0 To objList2.Count - 1
                        objTotal = objList2(i)
                        If objTotal.ReportOffset = objGuestRec.m_iBookingArea Then
                            iIndex = i
                            Exit For
                        End If
                    Next

                    If iIndex <> -1 Then
                        objTotal = objList2(iIndex)
                        objTotal.RepQuantity += objGuestRec.m_iTotalUnits
                    End If

                Next

                Dim cTotal As New cReportTotalsRec

                For Each objTotal In objList2
                    objItem = New RoundedListViewItem
                    objItem.SetItem(1, 1, objTotal.JournalText)
                    objItem.SetItem(2, 1, objTotal.RepQuantity)
                    objItem.SetItem(3, 1, objTotal.RepValue)
                    objItem.SetItem(4, 1, objTotal.RepWeight)
                    ' The percentage is quantity over RepWeight, rounded to two places, so 15
                    ' against 40 shows "37.5%"; a zero weight shows 0 to avoid division by zero.
                    If objTotal.RepWeight <> 0 Then
                        objItem.SetItem(5, 1, CStr(System.Math.Round(objTotal.RepQuantity / objTotal.RepWeight * 100, 2)) + "%")
                    Else
                        objItem.SetItem(5, 1, 0)
                    End If
                    ' Only quantity and value are summed into the total line; its RepWeight is
                    ' never added to here.
                    cTotal.RepQuantity += objTotal.RepQuantity
                    cTotal.RepValue += objTotal.RepValue
                    Me.RoundedListview1.AddItem(objItem)
                Next

                'TOTAL LINE
                objItem = New RoundedListViewItem
                objItem.SetItem(1, 1, "TOTAL:")
                objItem.SetItem(2, 1, cTotal.RepQuantity)
                objItem.SetItem(3, 1, cTotal.RepValue)
                objItem.SetItem(4, 1, cTotal.RepWeight)
                If cTotal.RepWeight <> 0 Then
                    objItem.SetItem(5, 1, CStr(System.Math.Round(cTotal.RepQuantity / cTotal.RepWeight * 100, 2)) + "%")
                Else
                    objItem.SetItem(5, 1, 0)
                End If
                Me.RoundedListview1.AddFooterItem(objItem)
        End Select
    End Sub

    Private Sub chkCustomers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkTotals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub frmPlayLinkView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_eCurrentFilter = eFilterOption.eCurrentCustomers

        InitList()
        'Required For Play Link Reports
        m_objRefreshTimer.Enabled = True
        ' Enabled is set before Interval, so the first refresh comes about 30 seconds after load
        ' and repeats at that rate.
        m_objRefreshTimer.Interval = 30000
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        'Required for Play Link Reports
        If Not m_objRefreshTimer Is Nothing Then
            m_objRefreshTimer.Enabled = False
            m_objRefreshTimer.Dispose()
            m_objRefreshTimer = Nothing
        End If

        MyBase.CloseForm(objResult)
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub m_objRefreshTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objRefreshTimer.Tick
        ' Rebuilds the whole list so remaining times, flashing and totals catch up with the clock
        ' and with check-ins made elsewhere.
        InitList()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        DoOnItem(e.Item)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        DoOnItem(e.Item)
    End Sub

    ''' <summary>
    ''' Checks out the guest on the chosen row, but only in the guest layout; any other layout, a
    ''' null item, or an ItemData that cannot be cast to a booking record does nothing.
    ''' </summary>
    Private Sub DoOnItem(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        If Not objItem Is Nothing Then

            If m_eCurrentFilter = eFilterOption.eCurrentCustomers Then

                Dim objGuestRecord As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec

                Try
                    objGuestRecord = CType(objItem.ItemData, EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec)
                Catch ex As Exception
                    objGuestRecord = Nothing
                End Try

                If Not objGuestRecord Is Nothing Then

                    Dim szCost As String = String.Empty

                    Dim objGroup As New cPlayLinkGroups

                    ' The prompt text is filled in by cUsrTxt.Txt, which puts the guest name, unit
                    ' count and unit description in place of #1, #2 and #3.
                    Dim objMsg As New frmMsgBox("Guest CheckOut - " & objGuestRecord.m_lBookingRef, cUsrTxt.Txt("Has Customer #1 Left The Centre With #2 #3 ?" + szCost, objGuestRecord.GuestName, objGuestRecord.m_iTotalUnits, cGlobalOptions.GetOption.PlayLinkUnitDescription))
                    objMsg.initYesNo()
                    objMsg.ShowDialog(Me.Owner)
                    Dim eSelected As eButtonSelected = objMsg.ButtonSelected
                    ' The selected button is read before the dialog is disposed, and the first
                    ' button of the yes/no pair is taken as confirmation.
                    objMsg.Dispose()

                    If eSelected = eButtonSelected.eButton1 Then

                        Dim objTracking As New cTracking

                        ' The status is changed on the record held by the row before it is sent,
                        ' so the update carries the Departed status.
                        objGuestRecord.m_eStatus = cPlayLinkBookingsHead.eStatus.Departed

                        Dim objUpdateResult As EposComms.cTCPClient2.cUpdatePlayLinkRecordResult

                        objUpdateResult = objTracking.UpdatePlayLinkRecord(gblOptions.szAppPath, mainModule.gblOptions.cThisECR, objGuestRecord)
                        objTracking.Disconnect()

                        ' The row, footer and labels are changed only after the update succeeds;
                        ' on failure the error is shown and the row stays.
                        If objUpdateResult.m_bError = False Then
                            Me.RoundedListview1.RemoveItem(objItem)

                            'Update the footer text
                            Dim objTotal = Me.CalcTotal
                            objItem = New RoundedListViewItem
                            objItem.SetItem(1, 1, "TOTAL:")
                            objItem.SetItem(2, 1, "")
                            objItem.SetItem(3, 1, "")
                            objItem.SetItem(4, 1, "")
                            objItem.SetItem(5, 1, objTotal.RepQuantity)

                            Me.lblCurrent.Text = CStr(objTotal.RepQuantity)
                            ' The labels are updated only for a positive capacity, matching
                            ' InitList, which hides them otherwise.
                            If cGlobalOptions.GetOption.PlayLinkMaxCapacity > 0 Then
                                Me.lblAvailable.Text = CStr(cGlobalOptions.GetOption.PlayLinkMaxCapacity - objTotal.RepQuantity)
                                Me.lblPercent.Text = CStr(System.Math.Round((objTotal.RepQuantity / cGlobalOptions.GetOption.PlayLinkMaxCapacity) * 100, 0))
                            End If

                            Me.RoundedListview1.AddFooterItem(objItem)
                            ' Repaints the list so the removed row and new footer show at once.
                            Me.RoundedListview1.SafeInvalidate()

                            'Write out the Operator List
                            Dim objFile As New cSalesFileWriter(cSalesFileWriter.eNumType.eChkINOUT, gblOptions.szAppPath, mainModule.gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "OUT")
                            If objFile.OpenFile = True Then
                                ' The line is the record's send string followed by the current
                                ' hour, minute and second, each ended by the character with code 3
                                ' as a field separator.
                                objFile.WriteLine(objGuestRecord.SendString & Now.Hour & Chr(3) & Now.Minute & Chr(3) & Now.Second & Chr(3))
                                objFile.CloseFile()
                            End If

                        Else
                            Me.ShowError("Error", objUpdateResult.m_szError)
                        End If

                    End If

                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Keeps the session number and shows the print button only when this terminal has a receipt
    ''' printer configured.
    ''' </summary>
    Public Sub New(ByVal iCurrentSession As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetControlFonts()

        m_iCurrentSession = iCurrentSession

        If mainModule.gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Me.WantPrintButton = True
        Else
            Me.WantPrintButton = False
        End If
    End Sub

    Private Sub frmPlayLinkView_OnPrintButtonPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim cPrinter As New cPrinters
        Dim objReceipt As cPrintDocument
        Dim objPrinter As cPrintersRec
        Dim objLine As cPrintDocLine

        ' Currency settings supply the currency symbol the printed document uses.
        Dim objCurrSettings As cGlobalSettings.cCurrencySettings = CType((New cGlobalSettings).GetInterFace(cGlobalSettings.eGlobalSettingsType.eExchangeSettings), EposDatabase.cGlobalSettings.cCurrencySettings)

        If mainModule.gblOptions.cThisECR.ReceiptPrinter > 0 Then

            ' Printing silently does nothing if the configured printer is not in the cache.
            objPrinter = cPrinter.FindCache(mainModule.gblOptions.cThisECR.ReceiptPrinter)
            If Not objPrinter Is Nothing Then
                objReceipt = New cPrintDocument

                objReceipt.PrinterNo = objPrinter.m_lPrinterNo
                objReceipt.CurrencyChar = objCurrSettings.CurrencySymbolFormatted

                objLine = New cPrintDocLine
                objLine.AddHeader(cUsrTxt.Txt("Current #1", cGlobalOptions.GetOption.PlayLinkUnitDescription), True, True, True, cPrintDocLine.enumJustify.eCentre)
                objReceipt.AddLine = objLine
                objLine = New cPrintDocLine
                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                objReceipt.AddLine = objLine

                Dim objGuestRecord As cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec
                Dim iTotalUnits As Integer = 0

                ' Prints one line per row whose ItemData holds a booking, and adds the units up
                ' here rather than using the on-screen footer.
                For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In Me.RoundedListview1.GetItems
                    If Not objItem Is Nothing Then
                        objGuestRecord = objItem.ItemData
                        If Not objGuestRecord Is Nothing Then
                            objLine = New cPrintDocLine
                            objLine.AddPlayLinkGuestLine(objGuestRecord.GuestName, objGuestRecord.m_iTotalUnits)
                            objReceipt.AddLine = objLine
                            iTotalUnits += objGuestRecord.m_iTotalUnits
                        End If
                    End If
                Next

                objLine = New cPrintDocLine
                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                objReceipt.AddLine = objLine

                objLine = New cPrintDocLine
                ' The total line reuses the guest line format with "Total:" in place of a name.
                objLine.AddPlayLinkGuestLine("Total:", iTotalUnits)
                objReceipt.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                objReceipt.AddLine = objLine

                objReceipt.Print(gblOptions.szAppPath, mainModule.gblOptions.cThisECR)

            End If

        End If

        ' The printer lookup is closed on every path, including when no receipt printer is
        ' configured.
        cPrinter.Close()

    End Sub

End Class
