' Builds the table plan's function bar from the reservation interface and handles the reservation
' steps around a sale. InitTableBookingsFunctionBar reads m_eTablePlanFunctionView and fills the
' bar with either today's bookings or the next free tables. Each page gets its entries, then two
' arrow keys and an Exit Mode key. ViewTableBookings_Function switches that field before it calls
' the rebuild, so the field must be set first. The other methods share m_objResInterface: they
' close the table after payment, block transfers onto reserved tracks, open, store and move
' bookings, seat walk-ins, show booking details and spread the table wait time.
Option Strict On
Option Explicit On

Imports System.io
Imports System.Security.Cryptography
Imports EposDatabase.cConnectionHistoryRec
Imports EposDatabase.cModifierLink
Imports EposComms
Imports Common.LogSender

Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.IO.Ports

Imports EposDatabase.My.Resources
Imports EposDatabase
Imports PosLink.EngineEnums
Imports System.Windows.forms

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Bookings References"

#End Region


#Region "Reservations"

    ''' <summary>
    ''' Invoke needs a delegate; this one re-enters InitTableBookingsFunctionBar on the UI thread.
    ''' </summary>
    Private Delegate Sub DelegateInitTableBookingsFunctionBar()

    ''' <summary>
    ''' Rebuilds the function bar for the current table plan view. It clears the bar and adds one
    ''' button per booking or free table, over as many pages as needed. It then adds navigation keys
    ''' to each page and draws the bar. The work must run on the bar's UI thread; calls from other
    ''' threads are marshalled there.
    ''' </summary>
    Private Sub InitTableBookingsFunctionBar()

        ' With no function bar there is nothing to fill.
        If m_objFunctionBar Is Nothing Then Exit Sub
        ' Windows Forms controls may only be changed on the thread that created them. A call from
        ' any other thread re-enters this method through Invoke and does no work itself.
        If m_objFunctionBar.InvokeRequired Then
            ' The delegate points back at this same method, so the marshalled call runs every
            ' check again from the top, including the Nothing test on m_objFunctionBar, and then
            ' takes the Else branch because it is now on the bar's own thread.
            Dim objDelegate As New DelegateInitTableBookingsFunctionBar(AddressOf InitTableBookingsFunctionBar)
            ' Control.Invoke rethrows on the calling thread any exception raised by the rebuild.
            ' It goes to DoAssert and is not passed on, so a failed rebuild does not stop the
            ' caller.
            Try
                ' Control.Invoke waits until the UI thread has finished the rebuild, so when this
                ' line returns without an exception the bar has already been filled and drawn.
                m_objFunctionBar.Invoke(objDelegate)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else


            ' The bar is cleared before the view is checked. Every early Exit Sub below, and any
            ' view with no Case here, therefore leaves the bar empty and DrawKeyboard is not
            ' called.
            FunctionBar.ClearAllKeys()
            ' Removing the pages as well as the keys means a shorter list does not leave behind
            ' pages or keys from an earlier, longer one. This matches iPage starting again at 1
            ' below.
            FunctionBar.ClearAllPages()
            ' ViewTableBookings_Function sets this field to eBookings just before it calls here.
            ' When the field holds eFunctionBar, that method builds the bar through
            ' SafeInitFunctionBar and does not come here.
            Select Case m_eTablePlanFunctionView
                Case EngineEnums.eTablePlanFunctionView.eBookings
                    ' Without a reservation interface the bar stays empty.
                    If m_objResInterface Is Nothing Then Exit Sub
                    ' The list is fetched again on every rebuild and is not kept anywhere in this
                    ' class, so the bar shows what the interface returns at the moment of the
                    ' call.
                    Dim objBookingResult As cResTableInterface.cGetTodaysBookingsResult = m_objResInterface.GetTodaysBookings(True)
                    ' A missing result also leaves the bar empty and undrawn.
                    If objBookingResult Is Nothing = True Then Exit Sub
                    ' iPage, iCol and iRow are 1-based and go straight to FunctionBar.Init as the
                    ' key's page, column and row. Together they always name the cell the next key
                    ' will take.
                    Dim iPage As Integer = 1
                    Dim iCol As Integer = 1
                    Dim iRow As Integer = 1
                    Dim lEntry As Long = 1
                    Dim lTotal As Long
                    ' lTotal is the number of cells on one page. For example, 3 keys across and 4
                    ' down gives 12.
                    lTotal = FunctionBar.KeysAccross * FunctionBar.KeysDown
                    Dim szText As String
                    ' Colours and font are read once per rebuild, so every entry and navigation
                    ' key on every page shares them. A change to the global options shows only
                    ' after the bar is rebuilt.
                    Dim TextColour As System.Drawing.Color = cGlobalOptions.GetOption.m_ButtonTextColour
                    Dim KeyColour As System.Drawing.Color = cGlobalOptions.GetOption.m_ButtonColour
                    Dim objDataRec As cKeyboardDetRec
                    Dim DefaultFontStyle As FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                    Dim DefaultFontName As String = cGlobalOptions.GetOption.DefaultFontName
                    ' The same size goes to the entry buttons and to all three navigation keys.
                    Dim DefaultFontSize As Single = GetDefaultFontSize()
                    ' bAddArrows starts True so that an empty or missing booking list still gets
                    ' arrows and Exit Mode on page 1, which leaves the user a way out of the mode.
                    ' It is set False only when a page has just been closed with its own
                    ' navigation keys. That stops a second set being added to the next page, which
                    ' is still empty if no entries follow.
                    Dim bAddArrows As Boolean = True

                    ' When m_arrBookings is Nothing the loop is skipped and iRow and iCol stay at
                    ' 1. The trailing block then puts the left arrow at row 1 column 1, the right
                    ' arrow at row 1 column 2, and Exit Mode at row 2.
                    If objBookingResult.m_arrBookings Is Nothing = False Then
                        ' Bookings are placed in the order the array holds them, left to right and
                        ' then down. Nothing here sorts them.
                        For Each objBooking As cResTableInterface.cCheckStatusInfo In objBookingResult.m_arrBookings
                            ' Each button has up to four lines: guest name, booking time and table
                            ' number, plus covers.
                            szText = objBooking.GuestName & vbNewLine &
                                cUtilities.FormatTime(objBooking.m_dtBookingTime, False)
                            ' TableNo and m_iCovers are joined with &, which turns them into text.
                            ' For a booking with 4 covers, the button reads the guest name, the
                            ' formatted time, "Table" with the number, and "Covers 4".
                            szText &= vbNewLine & "Table " & objBooking.TableNo
                            ' The covers line is left out when covers are zero or fewer.
                            If objBooking.m_iCovers > 0 Then
                                ' With zero covers the button has three lines instead of four.
                                ' Each line is separated by vbNewLine.
                                szText &= vbNewLine & "Covers " & objBooking.m_iCovers
                            End If
                            ' The send string is the check ID and booking reference joined by one
                            ' comma, ID first. For example, "17" and "B5" give "17,B5".
                            Dim szSendString As String = objBooking.ResCheckID & "," & objBooking.BookingRef
                            ' Entry buttons are popup buttons with no key action. The booking is
                            ' identified by the send string, passed as item data.
                            Dim objButton As CustomControl.KeyboardControl.cButton = FunctionBar.Init(gblOptions.szAppPath, 1, iPage, iCol, iRow, CType(TextColour.ToArgb, Long), CType(KeyColour.ToArgb, Long), CustomControl.KeyboardControl.cButton.enumKeyTypes.eNoAction, szText, 0, 1, 1, False, String.Empty, CustomControl.Theme.ImagePosition.eBackground, String.Empty, DefaultFontName, DefaultFontSize, DefaultFontStyle, False, 0, szSendString, CustomControl.KeyboardControl.cButton.eKeyBoardType.ePopupBtn, String.Empty, CustomControl.Theme.TextAlignment.eMiddleCentre, 0, 0)
                            ' Only entry buttons size to fit their text; the navigation keys keep
                            ' one key cell each.
                            objButton.SizeToFit = True
                            iCol = iCol + 1
                            ' Setting the flag back to True after each entry means the trailing
                            ' block after the loop adds keys only when this entry did not also
                            ' close the page. The page-full check just below may clear it again
                            ' straight away.
                            bAddArrows = True
                            ' Wrap to the next row once the column passes KeysAccross. iCol then
                            ' points at the next free cell.
                            If iCol > FunctionBar.KeysAccross Then
                                iRow = iRow + 1
                                iCol = 1
                            End If
                            ' Entries fill every row except the bottom two, which hold the page's
                            ' arrow keys and Exit Mode. The check runs after the column wrap, so
                            ' it fires as soon as the next free cell is past row KeysDown - 2.
                            ' With KeysAccross 3 and KeysDown 4, six bookings fill rows 1 and 2.
                            ' The sixth wraps iRow to 3, the arrows go in row 3 columns 1 and 2,
                            ' and Exit Mode goes in row 4.
                            If iRow > FunctionBar.KeysDown - 2 Then
                                bAddArrows = False
                                ' A new record is made for each key. Fields this code never sets,
                                ' such as m_SecurityEnabled, m_SecurityGroups,
                                ' m_UseItemDescription, CountDownGroup and ItemData, therefore
                                ' reach Init with the record's own starting values and never with
                                ' values from the previous key.
                                objDataRec = New cKeyboardDetRec
                                ' With KeysDown of 3 or more, iRow only grows at a column wrap, so
                                ' this block runs with iCol at 1. With KeysDown of 2, KeysDown - 2
                                ' is 0 and the block runs after every entry. For example, with 4
                                ' across, each page then holds one entry at column 1, the arrows
                                ' at columns 2 and 3, and Exit Mode on row 2.
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 1
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = String.Empty
                                ' Both arrows are eNextPage keys; they differ only in image and
                                ' m_KeyOffset, which is 2 for the left arrow and 1 for the right.
                                ' Keep these pairs identical in every place the keys are built, so
                                ' that both views and both positions behave alike.
                                objDataRec.m_szImageFileName = "LeftArrow.bmp"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                objDataRec.m_KeyOffset = 2
                                ' Keyboard number 1 matches the 1 passed for the entry buttons, so
                                ' every key on every page belongs to the same keyboard.
                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                ' objDataRec only collects the arguments for this call. In this
                                ' view, the last two arguments of the navigation keys are literal
                                ' zeros, as they are for the entry buttons.
                                objButton = FunctionBar.Init(gblOptions.szAppPath,
                               objDataRec.m_KeyboardNo,
                               objDataRec.m_PageNo,
                               objDataRec.m_KeyCol,
                               objDataRec.m_KeyRow,
                               objDataRec.m_TextColour,
                               objDataRec.m_KeyColour,
                               objDataRec.m_KeyType,
                               objDataRec.KeyText,
                               objDataRec.m_KeyOffset,
                               objDataRec.m_KeysRight,
                               objDataRec.m_KeysDown,
                               objDataRec.m_SecurityEnabled,
                               objDataRec.m_SecurityGroups,
                               objDataRec.m_BtnImagePos,
                               objDataRec.m_szImageFileName,
                               objDataRec.m_FontFamily,
                               objDataRec.m_FontSize,
                               objDataRec.m_FontStyle,
                               objDataRec.m_UseItemDescription,
                               objDataRec.CountDownGroup,
                               objDataRec.ItemData,
                               CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                               String.Empty,
                               CustomControl.Theme.TextAlignment.eMiddleCentre,
                               0,
                               0)
                                ' The right arrow goes in the cell just right of the left arrow,
                                ' on the same row.
                                iCol = iCol + 1
                                objDataRec = New cKeyboardDetRec
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 1
                                ' Both arrows carry the same page number, so each page has its own
                                ' pair.
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = String.Empty
                                objDataRec.m_szImageFileName = "RightArrow.bmp"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                objDataRec.m_KeyOffset = 1
                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                objButton = FunctionBar.Init(gblOptions.szAppPath,
                               objDataRec.m_KeyboardNo,
                               objDataRec.m_PageNo,
                               objDataRec.m_KeyCol,
                               objDataRec.m_KeyRow,
                               objDataRec.m_TextColour,
                               objDataRec.m_KeyColour,
                               objDataRec.m_KeyType,
                               objDataRec.KeyText,
                               objDataRec.m_KeyOffset,
                               objDataRec.m_KeysRight,
                               objDataRec.m_KeysDown,
                               objDataRec.m_SecurityEnabled,
                               objDataRec.m_SecurityGroups,
                               objDataRec.m_BtnImagePos,
                               objDataRec.m_szImageFileName,
                               objDataRec.m_FontFamily,
                               objDataRec.m_FontSize,
                               objDataRec.m_FontStyle,
                               objDataRec.m_UseItemDescription,
                               objDataRec.CountDownGroup,
                               objDataRec.ItemData,
                               CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                               String.Empty,
                               CustomControl.Theme.TextAlignment.eMiddleCentre,
                               0,
                               0)
                                ' Exit Mode starts the following row at column 1 and spans two
                                ' keys across, so it sits under both arrows.
                                iRow = iRow + 1
                                iCol = 1
                                objDataRec = New cKeyboardDetRec
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 2
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eExitMode
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = "Exit Mode"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                ' Only the arrows use offsets; 2 marks the left arrow and 1 the
                                ' right. Exit Mode has no offset.
                                objDataRec.m_KeyOffset = 0

                                ' No image file is set, unlike the two arrows, so this key shows
                                ' only its KeyText.
                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                objButton = FunctionBar.Init(gblOptions.szAppPath, objDataRec.m_KeyboardNo,
                               objDataRec.m_PageNo,
                               objDataRec.m_KeyCol,
                               objDataRec.m_KeyRow,
                               objDataRec.m_TextColour,
                               objDataRec.m_KeyColour,
                               objDataRec.m_KeyType,
                               objDataRec.KeyText,
                               objDataRec.m_KeyOffset,
                               objDataRec.m_KeysRight,
                               objDataRec.m_KeysDown,
                               objDataRec.m_SecurityEnabled,
                               objDataRec.m_SecurityGroups,
                               objDataRec.m_BtnImagePos,
                               objDataRec.m_szImageFileName,
                               objDataRec.m_FontFamily,
                               objDataRec.m_FontSize,
                               objDataRec.m_FontStyle,
                               objDataRec.m_UseItemDescription,
                               objDataRec.CountDownGroup,
                               objDataRec.ItemData,
                               CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                               String.Empty,
                               CustomControl.Theme.TextAlignment.eMiddleCentre,
                               0,
                               0)
                                ' Start the new page at row 1, column 1. The page just closed now
                                ' holds its entries plus the three navigation keys.
                                iCol = 1
                                iRow = 1
                                iPage = iPage + 1
                                lEntry = 1
                            End If
                            ' lEntry counts the entries handled since the last page break. After a
                            ' break it is set to 1 and then raised here, so it is 2 when the next
                            ' page's first entry is placed.
                            lEntry = lEntry + 1

                        Next
                    End If
                    ' These are the navigation keys for the last, partly filled page. They start
                    ' at the cell after the last entry rather than in the bottom rows, so where
                    ' they sit depends on how many entries that page holds.
                    If bAddArrows = True Then
                        ' Here iRow and iCol are the cell after the last entry. With 3 across, 4
                        ' down and four bookings, entries take row 1 and row 2 column 1. The
                        ' arrows then take row 2 columns 2 and 3, and Exit Mode takes row 3. With
                        ' exactly six bookings the flag is False and no extra page is made. With
                        ' seven, page 2 holds the seventh booking at row 1 column 1, followed by
                        ' its keys.
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 1
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = String.Empty
                        objDataRec.m_szImageFileName = "LeftArrow.bmp"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 2
                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        ' objButton is declared again here because the one in the loop belongs to
                        ' the For Each block and cannot be used outside it.
                        Dim objButton As CustomControl.KeyboardControl.cButton = FunctionBar.Init(gblOptions.szAppPath,
                              objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              0,
                              0)
                        ' The right arrow takes the next column on the same row as the left arrow,
                        ' as it does on full pages.
                        iCol = iCol + 1
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 1
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = String.Empty
                        objDataRec.m_szImageFileName = "RightArrow.bmp"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 1
                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        objButton = FunctionBar.Init(gblOptions.szAppPath,
                              objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              0,
                              0)
                        ' Exit Mode moves to column 1 of the next row so that it sits under the
                        ' arrows, as on full pages.
                        iRow = iRow + 1
                        iCol = 1
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 2
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eExitMode
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = "Exit Mode"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 0

                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        objButton = FunctionBar.Init(gblOptions.szAppPath, objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              0,
                              0)
                    End If
                    ' The drag-away tag tells the two views apart: TABLEBOOKINGS here,
                    ' TABLENEXTFREE for free tables.
                    FunctionBar.EnableDragAwayKey = "TABLEBOOKINGS"
                    ' Draw once, after every page has all its keys.
                    FunctionBar.DrawKeyboard(False, 1, 1)
                    ' AllowDrop is turned off after drawing, so the bar takes no dropped data in
                    ' the bookings view. The free-table view below does the same.
                    FunctionBar.AllowDrop = False
                ' Uses the same paging and navigation layout as the bookings view; only the button
                ' text, key type and send string differ.
                Case EngineEnums.eTablePlanFunctionView.eNextFreeTables
                    ' As for bookings, a missing interface or result leaves the bar cleared and
                    ' undrawn.
                    If m_objResInterface Is Nothing Then Exit Sub
                    ' The free-table list is also fetched again on each rebuild, with 0 as its
                    ' argument every time.
                    Dim objFreeTables As cResTableInterface.cGetNextFreeTablesResult = m_objResInterface.GetNextFreeTables(0)
                    If objFreeTables Is Nothing = True Then Exit Sub
                    ' These counters have the same names as in the bookings case. Each Case is its
                    ' own block, so they are declared afresh and start again at page 1, row 1,
                    ' column 1.
                    Dim iPage As Integer = 1
                    Dim iCol As Integer = 1
                    Dim iRow As Integer = 1
                    Dim lEntry As Long = 1
                    Dim lTotal As Long
                    lTotal = FunctionBar.KeysAccross * FunctionBar.KeysDown
                    Dim szText As String
                    Dim TextColour As System.Drawing.Color = cGlobalOptions.GetOption.m_ButtonTextColour
                    Dim KeyColour As System.Drawing.Color = cGlobalOptions.GetOption.m_ButtonColour
                    Dim objDataRec As cKeyboardDetRec
                    Dim DefaultFontStyle As FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                    Dim DefaultFontName As String = cGlobalOptions.GetOption.DefaultFontName
                    Dim DefaultFontSize As Single = GetDefaultFontSize()
                    Dim bAddArrows As Boolean = True

                    ' A Nothing table array skips the loop, just as a Nothing booking array does.
                    ' Page 1 then holds only the two arrows and Exit Mode.
                    If objFreeTables.m_arrTables Is Nothing = False Then
                        For Each objTable As cResTableInterface.cTableAvailInfo In objFreeTables.m_arrTables

                            ' Free-table buttons start with the formatted time rather than a guest
                            ' name. For table 12 with 4 covers, they read the time, "Table 12" and
                            ' "Covers 4".
                            szText = cUtilities.FormatTime(objTable.m_dtTime, False)
                            ' A table with LongTableNo above zero shows as "Table n". Otherwise
                            ' the raw m_szNumber is shown, with no prefix.
                            If objTable.LongTableNo > 0 Then
                                szText &= vbNewLine & "Table " & objTable.LongTableNo
                            Else
                                ' This line is used when LongTableNo is zero or less. If
                                ' m_szNumber is also empty, the second line is blank.
                                szText &= vbNewLine & objTable.m_szNumber
                            End If
                            ' The covers line appears only when covers are above zero.
                            If objTable.m_iCovers > 0 Then
                                szText &= vbNewLine & "Covers " & objTable.m_iCovers
                            End If
                            Dim szSendString As String = objTable.SendString
                            ' Unlike booking buttons, free table buttons are eTableBooking keys
                            ' and carry the table's own SendString.
                            Dim objButton As CustomControl.KeyboardControl.cButton = FunctionBar.Init(gblOptions.szAppPath,
                                    1,
                                    iPage,
                                    iCol,
                                    iRow,
                                    TextColour.ToArgb,
                                    KeyColour.ToArgb, CustomControl.KeyboardControl.cButton.enumKeyTypes.eTableBooking,
                                    szText,
                                    0,
                                    1,
                                    1, False,
                                    String.Empty,
                                   CustomControl.Theme.ImagePosition.eBackground, String.Empty, DefaultFontName, DefaultFontSize, DefaultFontStyle, False, 0, szSendString, CustomControl.KeyboardControl.cButton.eKeyBoardType.ePopupBtn, String.Empty, CustomControl.Theme.TextAlignment.eMiddleCentre, 0, 0)
                            ' As for bookings, only the entry buttons size to their text.
                            objButton.SizeToFit = True
                            iCol = iCol + 1
                            ' Re-arms the trailing block for this entry; the page-full check below
                            ' may clear it again.
                            bAddArrows = True
                            If iCol > FunctionBar.KeysAccross Then
                                iRow = iRow + 1
                                iCol = 1
                            End If
                            ' Same rule as for bookings: the bottom two rows are kept for the
                            ' arrows and Exit Mode.
                            If iRow > FunctionBar.KeysDown - 2 Then
                                ' After this, the trailing block is skipped unless another table
                                ' is placed on the next page.
                                bAddArrows = False
                                objDataRec = New cKeyboardDetRec
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 1
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = String.Empty
                                objDataRec.m_szImageFileName = "LeftArrow.bmp"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                objDataRec.m_KeyOffset = 2
                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                ' This left arrow ends its Init call with literal zeros. The right
                                ' arrow and Exit Mode that follow pass m_iModifier and
                                ' m_iPromptGroup from a new record instead.
                                objButton = FunctionBar.Init(gblOptions.szAppPath,
                               objDataRec.m_KeyboardNo,
                               objDataRec.m_PageNo,
                               objDataRec.m_KeyCol,
                               objDataRec.m_KeyRow,
                               objDataRec.m_TextColour,
                               objDataRec.m_KeyColour,
                               objDataRec.m_KeyType,
                               objDataRec.KeyText,
                               objDataRec.m_KeyOffset,
                               objDataRec.m_KeysRight,
                               objDataRec.m_KeysDown,
                               objDataRec.m_SecurityEnabled,
                               objDataRec.m_SecurityGroups,
                               objDataRec.m_BtnImagePos,
                               objDataRec.m_szImageFileName,
                               objDataRec.m_FontFamily,
                               objDataRec.m_FontSize,
                               objDataRec.m_FontStyle,
                               objDataRec.m_UseItemDescription,
                               objDataRec.CountDownGroup,
                               objDataRec.ItemData,
                               CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                               String.Empty,
                               CustomControl.Theme.TextAlignment.eMiddleCentre,
                               0,
                               0)
                                ' The right arrow goes in the next column on the arrow row, with
                                ' the same page number as the left arrow.
                                iCol = iCol + 1
                                objDataRec = New cKeyboardDetRec
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 1
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = String.Empty
                                objDataRec.m_szImageFileName = "RightArrow.bmp"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                objDataRec.m_KeyOffset = 1
                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                objButton = FunctionBar.Init(gblOptions.szAppPath,
                               objDataRec.m_KeyboardNo,
                               objDataRec.m_PageNo,
                               objDataRec.m_KeyCol,
                               objDataRec.m_KeyRow,
                               objDataRec.m_TextColour,
                               objDataRec.m_KeyColour,
                               objDataRec.m_KeyType,
                               objDataRec.KeyText,
                               objDataRec.m_KeyOffset,
                               objDataRec.m_KeysRight,
                               objDataRec.m_KeysDown,
                               objDataRec.m_SecurityEnabled,
                               objDataRec.m_SecurityGroups,
                               objDataRec.m_BtnImagePos,
                               objDataRec.m_szImageFileName,
                               objDataRec.m_FontFamily,
                               objDataRec.m_FontSize,
                               objDataRec.m_FontStyle,
                               objDataRec.m_UseItemDescription,
                               objDataRec.CountDownGroup,
                               objDataRec.ItemData,
                               CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                               String.Empty,
                               CustomControl.Theme.TextAlignment.eMiddleCentre,
                               objDataRec.m_iModifier,
                               objDataRec.m_iPromptGroup)
                                ' Exit Mode starts the next row at column 1 and spans two keys.
                                iRow = iRow + 1
                                iCol = 1
                                objDataRec = New cKeyboardDetRec
                                objDataRec.m_KeyRow = iRow
                                objDataRec.m_KeyCol = iCol
                                objDataRec.m_KeysDown = 1
                                objDataRec.m_KeysRight = 2
                                objDataRec.m_PageNo = iPage
                                objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eExitMode
                                objDataRec.m_KeyColour = KeyColour.ToArgb
                                objDataRec.m_TextColour = TextColour.ToArgb
                                objDataRec.KeyText = "Exit Mode"
                                objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                                objDataRec.m_KeyOffset = 0

                                objDataRec.m_KeyboardNo = 1
                                objDataRec.m_FontFamily = DefaultFontName
                                objDataRec.m_FontSize = DefaultFontSize
                                objDataRec.m_FontStyle = DefaultFontStyle
                                objButton = FunctionBar.Init(gblOptions.szAppPath, objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              objDataRec.m_iModifier,
                              objDataRec.m_iPromptGroup)
                                ' Reset to the first cell of a fresh page; nothing is placed on it
                                ' until the next table arrives.
                                iCol = 1
                                iRow = 1
                                iPage = iPage + 1
                                lEntry = 1
                            End If
                            ' As for bookings, lEntry is 2 when the first table of a new page is
                            ' placed.
                            lEntry = lEntry + 1
                        Next
                    End If
                    ' As for bookings, this also gives an empty or missing free table list its
                    ' navigation keys on page 1.
                    If bAddArrows = True Then
                        ' The keys for the last page start at the cell after its final table. With
                        ' 4 across, 5 down and thirteen tables, rows 1 to 3 of page 1 hold twelve
                        ' tables and close that page. The thirteenth goes to page 2 at row 1
                        ' column 1. Its arrows take columns 2 and 3, and Exit Mode takes row 2.
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 1
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = String.Empty
                        objDataRec.m_szImageFileName = "LeftArrow.bmp"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 2
                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        ' Declared again for the same reason as in the bookings view: the loop's
                        ' objButton is out of scope here.
                        Dim objButton As CustomControl.KeyboardControl.cButton = FunctionBar.Init(gblOptions.szAppPath,
                              objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              objDataRec.m_iModifier,
                              objDataRec.m_iPromptGroup)
                        ' The right arrow sits next to the left arrow on the same row and page.
                        iCol = iCol + 1
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 1
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = String.Empty
                        objDataRec.m_szImageFileName = "RightArrow.bmp"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 1
                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        objButton = FunctionBar.Init(gblOptions.szAppPath,
                              objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              objDataRec.m_iModifier,
                              objDataRec.m_iPromptGroup)
                        ' Exit Mode drops to column 1 of the row below the arrows.
                        iRow = iRow + 1
                        iCol = 1
                        objDataRec = New cKeyboardDetRec
                        objDataRec.m_KeyRow = iRow
                        objDataRec.m_KeyCol = iCol
                        objDataRec.m_KeysDown = 1
                        objDataRec.m_KeysRight = 2
                        objDataRec.m_PageNo = iPage
                        objDataRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eExitMode
                        objDataRec.m_KeyColour = KeyColour.ToArgb
                        objDataRec.m_TextColour = TextColour.ToArgb
                        objDataRec.KeyText = "Exit Mode"
                        objDataRec.m_BtnImagePos = CustomControl.Theme.ImagePosition.eBackground
                        objDataRec.m_KeyOffset = 0

                        objDataRec.m_KeyboardNo = 1
                        objDataRec.m_FontFamily = DefaultFontName
                        objDataRec.m_FontSize = DefaultFontSize
                        objDataRec.m_FontStyle = DefaultFontStyle
                        objButton = FunctionBar.Init(gblOptions.szAppPath, objDataRec.m_KeyboardNo,
                              objDataRec.m_PageNo,
                              objDataRec.m_KeyCol,
                              objDataRec.m_KeyRow,
                              objDataRec.m_TextColour,
                              objDataRec.m_KeyColour,
                              objDataRec.m_KeyType,
                              objDataRec.KeyText,
                              objDataRec.m_KeyOffset,
                              objDataRec.m_KeysRight,
                              objDataRec.m_KeysDown,
                              objDataRec.m_SecurityEnabled,
                              objDataRec.m_SecurityGroups,
                              objDataRec.m_BtnImagePos,
                              objDataRec.m_szImageFileName,
                              objDataRec.m_FontFamily,
                              objDataRec.m_FontSize,
                              objDataRec.m_FontStyle,
                              objDataRec.m_UseItemDescription,
                              objDataRec.CountDownGroup,
                              objDataRec.ItemData,
                              CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandardBtn,
                              String.Empty,
                              CustomControl.Theme.TextAlignment.eMiddleCentre,
                              objDataRec.m_iModifier,
                              objDataRec.m_iPromptGroup)
                    End If
                    ' Draw once, after all pages are complete.
                    FunctionBar.EnableDragAwayKey = "TABLENEXTFREE"
                    ' Drawn with the same arguments as the bookings view, once every page has its
                    ' entries and navigation keys.
                    FunctionBar.DrawKeyboard(False, 1, 1)
                    ' As in the bookings view, the bar takes no dropped data.
                    FunctionBar.AllowDrop = False
            End Select


        End If

    End Sub

    ''' <summary>
    ''' After payment, closes the reservation's table for check-tracked transactions and writes the
    ''' reservation send file. Does nothing when no interface is set, when its InterfaceType is
    ''' zero, or for any other track type.
    ''' </summary>
    Private Sub CompleteTableInterfaceTransaction(ByVal objThisECR As cECRRec, ByRef objTrans As cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByVal lCurrentTransNo As Long)
        ' CBool treats any nonzero InterfaceType as an active interface, and zero as none.
        If m_objResInterface Is Nothing = False AndAlso CBool(m_objResInterface.InterfaceType) = True Then
            ' Only check-tracked transactions reach the interface. Any other track type leaves the
            ' reservation untouched, and no send file is written.
            If objTrans.TrackType = cTransaction.eTrackType.eTrackChecks Then
                ' The trace text names ProcessMediaFinal, so log entries from this step appear
                ' under that name.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTrace, "In ProcessMediaFinal CloseTable")
                ' CloseTable is given the transaction and clerk. Its result is read only for the
                ' error state and message below.
                Dim objResult As cResTableInterface.cUpdateStatusResult = m_objResInterface.CloseTable(objTrans, objCurrentClerk)
                ' The message is only logged. This Sub returns nothing, so a CloseTable error is
                ' never passed on to the caller.
                Dim szErrorMessage As String = String.Empty
                ' The error text is read only when the error state is nonzero.
                If CInt(objResult.m_eErrorState) <> 0 Then
                    szErrorMessage = objResult.m_szError
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eTrace, "CloseTable error: " & szErrorMessage)
                End If
                ' The send file is written whether or not CloseTable reported an error.
                m_objResInterface.CreateResSendFile(objTrans, True, objCurrentClerk, lCurrentTransNo)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Blocks a transfer or merge onto a track that already holds a reservation. This applies only
    ''' when the interface forbids it and the source track carries a reservation too. This method
    ''' only ever sets bError to True, never False, so the caller must reset it beforehand and check
    ''' it afterwards.
    ''' </summary>
    Private Sub Reservation_DoTransferMergeTrackProc(ByVal objThisEcr As cECRRec,
                         ByRef objPreviousTrack As cTransaction, ByRef objTrans As cTransaction,
                         ByRef objTracking As cTracking, ByRef objCurrentClerk As cClerkRec,
                         ByVal objJournal As CustomControl.CustomJournal,
                         ByVal bCheckLogoffOnTableXFerFlag As Boolean, ByVal bIgnoreReservationPrompt As Boolean, ByVal lDestItems As Long, ByVal eType As cTransaction.eTrackType, ByVal lTempOffset As Long, ByRef bError As Boolean,
                         ByVal bUnattended As Boolean,
                         ByVal objCalcItemsResult As cCalcDestItemsResult)

        ' A source track with no reservation is never blocked, even when the destination track is
        ' reserved.
        If m_objResInterface Is Nothing = False AndAlso
                               m_objResInterface.DontAllowTransfer = True AndAlso
                               objPreviousTrack Is Nothing = False AndAlso
                               objPreviousTrack.ResCheckID.Length > 0 Then
            ' When the calculation result or its track collection is Nothing, no track is checked
            ' and bError keeps whatever value the caller gave it.
            If objCalcItemsResult Is Nothing = False Then
                If objCalcItemsResult.m_collTracks Is Nothing = False Then
                    ' Every track in the collection is scanned. Only one with the same type and
                    ' offset as the destination can set the error.
                    For Each objTracks As cTrackMasterRec In objCalcItemsResult.m_collTracks
                        ' The destination is the track with the same type and offset. It counts as
                        ' reserved when its ResCheckID is not empty.
                        If objTracks.m_Type = eType _
                AndAlso objTracks.m_Offset = lTempOffset AndAlso objTracks.ResCheckID.Length > 0 Then
                            ' bError is set before the unattended test, so attended and unattended
                            ' runs both return with it True.
                            bError = True
                            ' Unattended runs only set bError and show no message.
                            If bUnattended = True Then
                                ' Leaving the loop reaches End Sub straight away, so the result is
                                ' the same as the Exit Sub below, but without the message.
                                Exit For
                            End If
                            ' The dialog has one OK button, and its answer is not used; bError is
                            ' already set.
                            SafeShowMsgBox(cUsrTxt.Txt("Error"),
                                           cUsrTxt.Txt("Cannot Transfer To A Track With A Reservation Already Allocated"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            ' Stop at the first reserved match; one message is enough.
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If

    End Sub


#End Region



#Region "Table Bookings"

    ''' <summary>
    ''' Offers the bookings that can be seated at an empty table being opened, through the
    ''' reservation interface. Nothing when there is no interface, the track is not a table or the
    ''' table already has items.
    ''' </summary>
    Private Function ShowTableBookings(ByVal eType As cTransaction.eTrackType, ByVal lTable As Long, ByVal objDestItems As cCalcDestItemsResult, ByRef objCurrentClerk As cClerkRec,
                                       ByVal szReservationCheckID As String, ByVal szTableReservationRef As String, ByRef objTrans As cTransaction, ByVal bUnattended As Boolean) As cResTableInterface.cResult
        ' Unattended runs never show the booking prompt and return Nothing. Callers must treat
        ' Nothing as "no booking chosen".
        If m_objResInterface Is Nothing OrElse bUnattended Then Return Nothing
        ' Three track type values count as a table here. Any other type returns Nothing without
        ' asking the interface.
        If eType <> cTransaction.eTrackType.Table AndAlso eType <> cTransaction.eTrackType.eTable AndAlso eType <> cTransaction.eTrackType._TableNo Then Return Nothing
        ' A Nothing objDestItems counts as an empty table, so the prompt is still offered. One or
        ' more destination items means the table is already in use.
        If objDestItems IsNot Nothing AndAlso objDestItems.m_iDestItems > 0 Then Return Nothing

        ' Because unattended runs returned above, bUnattended is always False by this point. The
        ' business date comes from this terminal's own record.
        Return m_objResInterface.OpenTable(m_ObjBaseForm, lTable, objCurrentClerk, szReservationCheckID, szTableReservationRef, False, gblOptions.cThisECR.BusinessDate, objTrans, bUnattended)
    End Function

    ''' <summary>
    ''' Seats a booking chosen in ShowTableBookings at the table now open (lTable, or the
    ''' transaction's own table when 0).
    ''' </summary>
    Private Function AllocateTableBooking(ByRef objTrans As cTransaction, ByVal objBooking As cResTableInterface.cResult, ByVal lTable As Long, ByVal szTableReservationRef As String) As cResTableInterface.cResult
        ' A cancelled prompt is handled like a missing one: nothing is stored and Nothing is
        ' returned.
        If m_objResInterface Is Nothing OrElse objBooking Is Nothing OrElse objBooking.UserPressedCancel OrElse objTrans Is Nothing Then Return Nothing
        ' A booking needs a check ID before it can be stored. An empty or Nothing ID returns
        ' Nothing.
        If objBooking.ResCheckID Is Nothing OrElse objBooking.ResCheckID.Length = 0 Then Return Nothing

        ' For example, with lTable 0 and a transaction on offset 7, StoreTable gets the booking's
        ' check ID and 7.
        If lTable < 1 Then lTable = objTrans.Offset
        Return m_objResInterface.StoreTable(objBooking.ResCheckID, lTable)
    End Function

    ''' <summary>
    ''' Moves a booking with its bill from the table it was on to the table the bill moved to.
    ''' </summary>
    Private Function MoveTableBooking(ByRef objTrans As cTransaction, ByVal objBooking As cResTableInterface.cResult, ByVal objPreviousTrack As cTransaction, ByRef objCurrentClerk As cClerkRec) As cResTableInterface.cResult
        ' All four inputs must be present. Otherwise nothing moves and Nothing is returned.
        If m_objResInterface Is Nothing OrElse objBooking Is Nothing OrElse objTrans Is Nothing OrElse objPreviousTrack Is Nothing Then Return Nothing
        ' The booking moves from the previous track's offset to the new one. For example, it goes
        ' from table 3 to table 9 when the bill moved that way. The interface's own TableDuration
        ' is passed with it.
        Return m_objResInterface.MoveTable(objBooking, objPreviousTrack.Offset, objTrans.Offset, m_objResInterface.TableDuration, objCurrentClerk)
    End Function

    ''' <summary>
    ''' Switches the table plan's function bar between today's bookings and the function keys.
    ''' </summary>
    Private Function ViewTableBookings_Function(ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objJournal As CustomJournal, ByRef objRearForm As frmRearScreen,
                                                ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean,
                                                ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT
        ' Only the two text fields are set here. iRetCode keeps its default unless an error is
        ' found.
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' Without an interface the view is not switched, and the clerk sees the error text.
        If m_objResInterface Is Nothing Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Reservation Interface")
            Return objReturn
        End If

        ' Only eBookings switches back to the function keys. Any other value, including
        ' eNextFreeTables, switches to bookings, so pressing the key in the free-table view shows
        ' bookings.
        If m_eTablePlanFunctionView = eTablePlanFunctionView.eBookings Then
            m_eTablePlanFunctionView = eTablePlanFunctionView.eFunctionBar
            ' The default table plan bar is rebuilt through SafeInitFunctionBar.
            ' InitTableBookingsFunctionBar is not used for this view.
            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.eTablePlan_Default, True, objTrans, False)
        Else
            m_eTablePlanFunctionView = eTablePlanFunctionView.eBookings
            ' The field is set before this call because the rebuild chooses its content from
            ' m_eTablePlanFunctionView.
            InitTableBookingsFunctionBar()
        End If
        ' False is returned in both branches.
        objReturn.bResetFunctionBarPage = False
        Return objReturn
    End Function

    ''' <summary>
    ''' Seats walk-in guests: the table picked on the plan is opened with no booking prompt. With
    ''' DesignMyNight the clerk first picks the covers and a free area (frmDesignMyNightWalkIn); the
    ''' walk-in is booked there and the table opens with that booking.
    ''' </summary>
    Private Function ReservationWalkIn_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bUnattended As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' The table comes from the current selection on the table plan. With no plan there is no
        ' selection.
        Dim objTable As TablePlanDetRec = Nothing
        If m_objTablePlan IsNot Nothing Then objTable = m_objTablePlan.SelectedTable
        ' A missing selection and a table number below 1 both return this error, and nothing is
        ' opened.
        If objTable Is Nothing OrElse objTable.m_lTableNo < 1 Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Table Selected")
            Return objReturn
        End If

        Dim szReservationCheckID As String = String.Empty
        ' Only this interface type, and only when someone is at the till, first books the walk-in
        ' through the dialog. Every other case opens the table with an empty check ID.
        If m_objResInterface IsNot Nothing AndAlso m_objResInterface.InterfaceType = cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight AndAlso Not bUnattended Then
            Dim objWalkIn As New frmDesignMyNightWalkIn(m_objResInterface, 0)
            objWalkIn.ShowDialog(m_ObjBaseForm)
            ' DialogResult, SelectedArea and Covers are all read before Dispose, so their values
            ' survive after the form is gone.
            Dim eResult As DialogResult = objWalkIn.DialogResult
            Dim objArea As cResTableInterface.cTableAvailInfo = objWalkIn.SelectedArea
            Dim iCovers As Integer = objWalkIn.Covers
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' by hand.
            objWalkIn.Dispose()
            ' A cancelled dialog returns with no error and no text, and no table is opened.
            If eResult <> DialogResult.OK Then
                objReturn.bResetFunctionBarPage = False
                Return objReturn
            End If
            ' One booking is made at the chosen area's time, for the chosen covers, on a list
            ' holding only that area, for the selected table number.
            Dim objBooking As cResTableInterface.cCreateBookingResult = m_objResInterface.CreateJoinedBooking(objArea.m_dtTime, iCovers, New ArrayList From {objArea}, String.Empty, objTable.m_lTableNo)
            ' An error state or a missing booking object both stop the walk-in. The interface's
            ' own error text is shown.
            If objBooking.m_eErrorState = cResTableInterface.eNumErrorState.eError OrElse objBooking.m_objBooking Is Nothing Then
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = objBooking.m_szError
                Return objReturn
            End If
            ' Once a check ID is set here, the Boolean below, szReservationCheckID.Length = 0,
            ' turns False.
            szReservationCheckID = objBooking.m_objBooking.ResCheckID
        End If

        ' The table opens as a _TableNo track for the selected table number. Both the check ID and
        ' the plan's ResTableRef go with it, the reference converted to text.
        If OpenTable(m_ObjJournal, objTrans, cTransaction.eTrackType._TableNo, True, objTable.m_lTableNo, False, True, False, objCurrentClerk, objKeyEventArgs, m_objRearForm, bUnattended,
                     szReservationCheckID.Length = 0, szReservationCheckID, CStr(objTable.ResTableRef), objTable, objRearDisplay, objSalesBroadcast, objCCTVDevice) Then
            ' Table plan mode is left only after OpenTable reports success.
            If TablePlanMode Then DoExitModeEvent(objTrans)
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Shows the guest details the reservation system holds for the sale's booking.
    ''' </summary>
    Private Function ResBookingInfo_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec,
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' The transaction is checked first. A sale with no check ID reports "No Booking On This
        ' Transaction" even when there is no interface.
        If objTrans Is Nothing OrElse objTrans.ResCheckID.Length = 0 Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Booking On This Transaction")
        ElseIf m_objResInterface Is Nothing Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Reservation Interface")
        Else
            ' ShowBookingInfo's result becomes this function's result, including its error code
            ' and text.
            objReturn = ShowBookingInfo(objTrans.ResCheckID, objTrans.ResBookingRef, bUnattended)
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' A booking key on the bookings bar ("check,booking" in its item data) shows that booking's
    ''' guest details.
    ''' </summary>
    Private Function TableBooking_KeyAction(ByVal objKey As KeyboardControl.cButton, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        ' Nothing item data becomes an empty string, which splits into one part and gives the
        ' error below. For example, "17,B5" gives "17" and "B5". With "17,B5,X", only the first
        ' two parts are used, so the reference is "B5".
        Dim arrParts() As String = CStr(If(objKey.ItemData, String.Empty)).Split(","c)
        ' With fewer than two parts there is no booking reference. This also guards
        ' ShowBookingInfo, which needs the interface to be set.
        If m_objResInterface Is Nothing OrElse arrParts.Length < 2 Then
            Dim objReturn As New KEYRETURN_STRUCT
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Booking On This Key")
            Return objReturn
        End If
        ' The first part is the check ID and the second the booking reference, in the order the
        ' bookings bar builds them.
        Return ShowBookingInfo(arrParts(0), arrParts(1), bUnattended)
    End Function

    ''' <summary>
    ''' A wait time key sets the table wait time to its minutes, here and on the other terminals.
    ''' </summary>
    Private Function TableWalkInTime_Keyarction(ByVal objKey As KeyboardControl.cButton, ByVal bUnattended As Boolean, ByRef objTrans As cTransaction, ByRef objJournal As CustomJournal,
                                                ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' The key's offset is used as the number of minutes. For example, a key with offset 15
        ' sets a 15-minute wait.
        Dim lMinutes As Long = objKey.KeyOffset
        ' The minutes are saved through cControl as the eTableWaitTime control value.
        Call New cControl().UpDateNextNo(cControl.ControlTypes.eTableWaitTime, lMinutes)
        ' The same minutes are sent as text in a UDP job of type eTableWaitTime, so that other
        ' terminals can pick up the value.
        RunUDPJob(gblOptions.szAppPath, EposComms.cUDPSender.eIRCJobTypes.eTableWaitTime, CStr(lMinutes), gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.STBykdsLoggingToFile), True, True, cLog.eLogType.eNone)
        ' The table plan key's right text is refreshed only while the key is shown. An empty
        ' FormattedTableWaitTime clears the text.
        If m_objTablePlanKey IsNot Nothing AndAlso m_objTablePlanKey.Visible Then
            m_objTablePlanKey.RightText = If(FormattedTableWaitTime.Length > 0, cUsrTxt.Txt("Current Wait Time") & ": " & FormattedTableWaitTime, String.Empty)
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' The guest and booking details the reservation system holds (frmResBookingInfo).
    ''' </summary>
    Private Function ShowBookingInfo(ByVal szResCheckID As String, ByVal szBookingRef As String, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' m_objResInterface must be set before this call. Both callers in this file return an
        ' error before calling when it is Nothing.
        Dim objInfo As cResTableInterface.cGetBookingInfoResult = m_objResInterface.GetBookingInfo(szResCheckID, szBookingRef)
        If objInfo Is Nothing OrElse objInfo.m_bError Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            ' A Nothing result gives "Booking Not Found"; a flagged error gives the interface's
            ' own message.
            objReturn.szText = If(objInfo Is Nothing, cUsrTxt.Txt("Booking Not Found"), objInfo.m_szError)
        ElseIf bUnattended = False Then
            ' The interface type is passed to the form along with the booking details.
            Dim objForm As New frmResBookingInfo(objInfo, m_objResInterface.InterfaceType)
            objForm.ShowDialog(m_ObjBaseForm)
            ' The modal form is disposed by hand after ShowDialog returns, because closing it does
            ' not dispose it.
            objForm.Dispose()
        End If
        Return objReturn
    End Function

#End Region
End Class
