' Runs a popup form for making or editing a timed booking: customer details, items sold from an
' on-screen keyboard, an area, a date and a start time slot, all checked against existing bookings
' fetched from the booking web service. The constructor builds the item keyboard from the PLU list
' it is given and copies the look of the caller's keyboard and journal. InitBooking, when an
' existing booking header was passed, loads that booking's fields and replays its detail lines
' through AddJournalItem. Keyboard presses and error corrections keep three running values in
' step: m_iQty (capacity units), m_dTotal (line value) and m_dTotalDepositDue. The time list and
' the save check both count existing bookings per time band through GetBookingsForDayArea, which
' caches one area-and-day result; saving packs everything into m_objRet, read back through
' ReturnData after an OK close, while delete closes with Abort.
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports SoapApis.PosLinkLoyaltyWebService
Imports SoapApis.Loyalty


''' <summary>
''' The popup base raises OK, Cancel and Delete events; the handlers below send them to OnSave,
''' CloseForm and OnDelete.
''' </summary>
Public Class frmPlayLinkBookingAvailability

    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Time band table used for every slot lookup in the time list and the save check: Slots
    ''' enumerates the bands, GetSlot maps an arrival time to its band, and GetSlots expands a band
    ''' and a duration in minutes into the bands that span covers.
    ''' </summary>
    Private m_rstPlayLinkTimeSlots As New EposDatabase.cPlayLinkTimeSlots
    Private m_rstPlayLinkAreas As New EposDatabase.cPlayLinkAreas
    ''' <summary>
    ''' Set by OnSave from the time box's ItemData and exposed through SelectedSlot; Nothing until
    ''' OnSave has run with a slot chosen.
    ''' </summary>
    Private m_objSelectedSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot
    ''' <summary>
    ''' Set by OnSave from the area box's ItemData and exposed through SelectedArea.
    ''' </summary>
    Private m_objSelctedArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
    ''' <summary>
    ''' Running total of capacity units over all journal lines, not of item counts; admissions,
    ''' MinBookingQty and the free-capacity checks all compare against it. AddJournalItem adds to it
    ''' and error correction subtracts from it.
    ''' </summary>
    Private m_iQty As Integer
    ''' <summary>
    ''' Deposit owed for the booking. Additive deposit types add or remove a rounded amount per
    ''' line, while the fixed and whole-total types overwrite it; UpdateDeposit must follow each
    ''' change so the label matches.
    ''' </summary>
    Private m_dTotalDepositDue As Double
    ''' <summary>
    ''' Taken from the loaded header and passed back unchanged in the saved header; nothing on this
    ''' form changes it.
    ''' </summary>
    Private m_dTotalDepositPaid As Double
    ''' <summary>
    ''' Running value of the journal: PLU lines add their value and other non-info lines subtract
    ''' theirs. Held as Decimal and converted to Double where it meets the header and the deposit
    ''' sums.
    ''' </summary>
    Private m_dTotal As Decimal
    ''' <summary>
    ''' Every line added this session or loaded from the booking, keyed by the transaction item's
    ''' Key, which is also the journal's key. Error-corrected lines stay here with their flag set,
    ''' so OnSave writes them out as info lines.
    ''' </summary>
    Private m_arrPlus As New EposDatabase.cCollection
    ''' <summary>
    ''' The booking being edited, or Nothing for a new booking. When set, the delete button is
    ''' shown, InitBooking seeds the form from it, and its booking reference is left out of every
    ''' capacity tally so the booking does not block itself.
    ''' </summary>
    Private m_objLoadFromHeader As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec = Nothing
    ''' <summary>
    ''' Result handed to the caller through ReturnData: built in full by OnSave, or by OnDelete with
    ''' just the reference and made-on date when nothing was built before.
    ''' </summary>
    Private m_objRet As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec = Nothing
    ''' <summary>
    ''' Reference, clerk and customer of the loaded booking; zero for a new booking until OnSave
    ''' picks the clerk or a customer is found.
    ''' </summary>
    Private m_lBookinRef As Long = 0
    Private m_lClerkID As Long = 0
    Private m_lCustomerNo As Long = 0
    ''' <summary>
    ''' Dates left at their default value (year 1) mean not set; the code tests Year against 1900 to
    ''' tell.
    ''' </summary>
    Private m_dtBookingMadeOn As Date
    ''' <summary>
    ''' Stored arrival of the loaded booking; shown as the time in InitBooking and used as the
    ''' cutoff for past bands in the time list.
    ''' </summary>
    Private m_dtArriveTime As Date
    ''' <summary>
    ''' Trading date passed in by the caller; check-in is offered only when the booking date matches
    ''' it by day, month and year.
    ''' </summary>
    Private m_dtBusDate As Date
    ''' <summary>
    ''' Set only by the check-in button before it saves, and copied into the returned record.
    ''' </summary>
    Private m_bPullTransaction As Boolean = False
    Private m_arrPLayLinkPlus As SortedList
    ''' <summary>
    ''' Starts as eAdvanceBooking for a new booking; OnSave turns eAdvanceBooking into ePulledTrans,
    ''' and the check-in button is shown and acts only for ePulledTrans.
    ''' </summary>
    Private m_eStatus As EposDatabase.cPlayLinkBookingsHead.eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.eAdvanceBooking
    Private m_iCurrentSession As Integer
    ''' <summary>
    ''' One web service client for the whole life of the form, built from the global options and
    ''' released in CloseForm.
    ''' </summary>
    Private m_objService As New cPosLinkPlayLinkRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)
    ''' <summary>
    ''' Last successful bookings fetch, valid only for m_lLastArea and m_stLastDate.
    ''' </summary>
    Private m_objAreaDateBookings As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
    ''' <summary>
    ''' Area and date the cached bookings belong to; written only together with a successful result.
    ''' </summary>
    Private m_lLastArea As Long
    Private m_stLastDate As Date

    ''' <summary>
    ''' One sellable item offered on the form's keyboard. It is looked up by PLU number when its key
    ''' is pressed, and again when its line is error-corrected so its deposit can be reversed.
    ''' </summary>
    Public Class cPlayLinkPluRec
        Public m_lPluNo As Long
        Public m_szDescription As String
        ''' <summary>
        ''' Unit price; a line's value is this times the entered quantity.
        ''' </summary>
        Public m_dPrice As Decimal
        Public m_iPriceLevel As Integer
        Public m_lPlayLinkGroup As Long
        Public m_szBottomLeftText As String
        ''' <summary>
        ''' Deposit figure whose meaning depends on m_eDepositType: a percentage of the line, a flat
        ''' amount per line, a fixed total, or a percentage of the whole total; zero turns the
        ''' deposit off for this item.
        ''' </summary>
        Public m_dDepositValue As Double = 0.0
        ''' <summary>
        ''' Capacity units each item uses; zero or less means the item adds no units.
        ''' </summary>
        Public m_iCapacityUnit As Integer
        Public m_eDepositType As EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType = EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.eNone
    End Class

    ''' <summary>
    ''' Returns all bookings for one area and day from the web service, reusing the stored result
    ''' while the area and date match the last successful fetch. Example: two lookups for area 3 on
    ''' the same day make one service call, while switching to area 4 or to another date makes a new
    ''' one. The stored result is kept until one of them changes, so bookings made elsewhere after
    ''' the first fetch are not seen until then.
    ''' </summary>
    Public Function GetBookingsForDayArea(ByVal iArea As Long, ByVal dtDate As Date) As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        Dim objRet As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        Dim objResult As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        Dim bRefresh As Boolean = False

        If m_lLastArea <> iArea Then
            bRefresh = True
        End If

        If m_stLastDate <> dtDate Then
            bRefresh = True
        End If

        If m_objAreaDateBookings Is Nothing Then
            bRefresh = True
        ElseIf m_objAreaDateBookings.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eCommsError Then
            bRefresh = True
        End If

        If bRefresh Then
            ' Day, month and year go to the service as separate numbers, so any time part of
            ' dtDate is not sent; eAll asks for bookings of every status.
            objResult = m_objService.GetPlayLinkBookings(CInt(iArea), dtDate.Day, dtDate.Month, dtDate.Year, SoapApis.PlayLinkReference.eBookingStatus.eAll)
            ' Only a result with eNoError is stored, together with the area and date it belongs
            ' to. A failed fetch drops what was stored, so the bookings of another area or day
            ' are never returned as these.
            If objResult IsNot Nothing AndAlso objResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                m_lLastArea = iArea
                m_stLastDate = dtDate
                m_objAreaDateBookings = objResult
            Else
                m_objAreaDateBookings = Nothing
            End If
        End If

        ' Callers read m_eErrorCode without a null check. When nothing is stored, this returns a
        ' new result marked eCommsError with the service's last exception text instead of
        ' Nothing.
        If m_objAreaDateBookings Is Nothing Then
            objResult = New SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
            objResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eCommsError
            objResult.m_szError = m_objService.LastException
            objRet = objResult
        Else
            objRet = m_objAreaDateBookings
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Time band chosen at save; read by the caller after the form closes.
    ''' </summary>
    Public ReadOnly Property SelectedSlot() As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot
        Get
            Return m_objSelectedSlot
        End Get
    End Property

    ''' <summary>
    ''' Booking record for the caller: filled by OnSave before the form closes with OK, or by
    ''' OnDelete before it closes with Abort.
    ''' </summary>
    Public ReadOnly Property ReturnData() As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec
        Get
            Return m_objRet
        End Get
    End Property

    ''' <summary>
    ''' Capacity units over the journal (see m_iQty), not a count of lines or items.
    ''' </summary>
    Public ReadOnly Property Quantity() As Integer
        Get
            Return m_iQty
        End Get
    End Property

    ''' <summary>
    ''' Area the booking was saved against; set by OnSave.
    ''' </summary>
    Public ReadOnly Property SelectedArea() As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
        Get
            Return m_objSelctedArea
        End Get
    End Property

    ''' <summary>
    ''' Points the on-screen text keyboard at whichever name or address box gained focus, so key
    ''' presses type into that box.
    ''' </summary>
    Private Sub txtEdit1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAddress3.OnFocus, txtSurName.OnFocus, txtForeName.OnFocus, txtAddress1.OnFocus, txtAddress2.OnFocus, txtAddress4.OnFocus, txtTitle.OnFocus
        InputKeyboard1.FocusControl = CType(sender, Control)
    End Sub

    ''' <summary>
    ''' Same routing for the contact and postcode boxes.
    ''' </summary>
    Private Sub txtEdit2_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTelephone.OnFocus, txtEmail.OnFocus, txtMobile.OnFocus, txtPostCode.OnFocus
        InputKeyboard1.FocusControl = CType(sender, Control)
    End Sub

    ''' <summary>
    ''' Fills the address boxes from the postcode through the loyalty web service. On an OK status
    ''' the user is asked for a house number, which is put in front of the first address line when
    ''' it is above zero; address lines one to four come from the first four entries of the result.
    ''' ZERO_RESULTS and a failed call show a message only when bShowError is True, and any other
    ''' status changes nothing. The service client is created for this call and disposed at the end.
    ''' </summary>
    Private Sub DoLookup(ByVal bShowError As Boolean)
        Dim objService As New cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

        Dim objResults As SoapApis.Loyalty.AddressResult = objService.GetAddressFromPostCode(Me.txtPostCode.Text)

        If objResults IsNot Nothing Then
            Select Case objResults.m_szStatus
                Case "OK"
                    ' A cancelled entry leaves the house number at 0, so the first line is used
                    ' just as returned.
                    Dim objFrm As New frmEntry("Enter House Number", cMagCardConfig.eNumCardTypes.eLoyaltyCard, 4, False, False, String.Empty)
                    objFrm.ShowDialog()
                    Dim lHouseNumber As Long = 0
                    If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                        lHouseNumber = objFrm.LongValue
                    End If

                    objFrm.Dispose()
                    objFrm = Nothing

                    If lHouseNumber > 0 Then
                        Me.txtAddress1.Text = lHouseNumber.ToString & " " & objResults.m_arrAddress(0)
                    Else
                        Me.txtAddress1.Text = objResults.m_arrAddress(0)
                    End If
                    Me.txtAddress2.Text = objResults.m_arrAddress(1)
                    Me.txtAddress3.Text = objResults.m_arrAddress(2)
                    Me.txtAddress4.Text = objResults.m_arrAddress(3)
                Case "ZERO_RESULTS"
                    If bShowError Then
                        Dim objFrm As New frmMsgBox("Error", "No Results For PostCode: " & Me.txtPostCode.Text.ToUpper)
                        objFrm.initOK()
                        ' The message closes by itself after its timeout as if button 1 were
                        ' pressed, so the form is not left waiting.
                        objFrm.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
                        objFrm.ShowDialog()
                        objFrm.Dispose()
                    End If
            End Select
        Else
            ' A Nothing result with no exception text counts as no answer, and nothing is shown.
            If objService.LastException.Length > 0 Then
                If bShowError Then
                    Dim objFrm As New frmMsgBox("Error", objService.LastException)
                    objFrm.initOK()
                    objFrm.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
                    objFrm.ShowDialog()
                    objFrm.Dispose()
                End If
            End If
        End If

        objService.Dispose()
        objService = Nothing

    End Sub

    ''' <summary>
    ''' Sets up the popup for one booking date. objLoadFromHeader is the booking to edit, or Nothing
    ''' for a new one; dtBusDate decides whether check-in is offered; arrPLayLinkPlus supplies the
    ''' keys to sell; objJournal and objMainKeyboard are only read for their look so this form
    ''' matches the main screen. The fields of an existing booking are not loaded here; InitBooking
    ''' does that.
    ''' </summary>
    Public Sub New(ByVal dtBookingDate As Date, ByVal objLoadFromHeader As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec, ByVal dtBusDate As Date, ByVal arrPLayLinkPlus As SortedList, ByVal iCurrentSession As Integer, ByVal objJournal As CustomControl.CustomJournal, ByVal objMainKeyboard As CustomControl.KeyboardControl)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        m_objLoadFromHeader = objLoadFromHeader
        m_dtBusDate = dtBusDate
        m_iCurrentSession = iCurrentSession

        Me.InputKeyboard1.FocusControl = Me.txtTitle
        Me.InputKeyboard1.UserKey1 = ""
        Me.InputKeyboard1.Key(0, 4).m_dKeyOffsetWidth = 2.4
        Me.InputKeyboard1.Key(0, 5).m_dKeyOffsetWidth = 0
        ' Follows the till's beep setting when a till record is loaded; otherwise the keyboard's
        ' default stays.
        If mainModule.gblOptions.cThisECR IsNot Nothing Then Me.InputKeyboard1.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eFlags1_DisableBeeps)

        Me.Title = "Booking Availability For " & EposDatabase.cUtilities.FormatDateString(dtBookingDate, False, "/")

        ' Delete is offered only when editing, which is why OnDelete can read m_objLoadFromHeader
        ' without a null check.
        If m_objLoadFromHeader IsNot Nothing Then
            WantDeleteButton = True
        End If

        m_arrPLayLinkPlus = arrPLayLinkPlus

        ' Clears whatever the designer or an earlier layout left before the item keys are added.
        Me.MainKeyboard.ClearPaneText()
        Me.MainKeyboard.ClearAllKeys()
        Me.MainKeyboard.ClearAllPages()

        Me.MainKeyboard.KeysAccross = 6
        Me.MainKeyboard.KeysDown = 6

        Me.MainKeyboard.KeyboardTheme = objMainKeyboard.KeyboardTheme

        Me.MainKeyboard.HeaderFontSize = objMainKeyboard.HeaderFontSize
        Me.MainKeyboard.HeaderSize = objMainKeyboard.HeaderSize
        Me.MainKeyboard.FlashWhenStockQtyBelow = objMainKeyboard.FlashWhenStockQtyBelow
        Me.MainKeyboard.HeaderBackColour = objMainKeyboard.HeaderBackColour
        Me.MainKeyboard.HeaderTextColour = objMainKeyboard.HeaderTextColour
        Me.MainKeyboard.HeaderFontName = objMainKeyboard.HeaderFontName
        Me.MainKeyboard.HeaderFontStyle = objMainKeyboard.HeaderFontStyle

        Me.CustomJournal1.JournalFormat = CustomControl.CustomJournal.enumFormat.eFontFormat

        Me.CustomJournal1.Font = objJournal.Font
        Me.CustomJournal1.HeaderFontSize = objJournal.HeaderFontSize
        Me.CustomJournal1.SubTotalFontSize = objJournal.SubTotalFontSize
        Me.CustomJournal1.ShowAdjustedTimes = objJournal.ShowAdjustedTimes
        Me.CustomJournal1.TableText = objJournal.TableText
        Me.CustomJournal1.TabText = objJournal.TabText
        Me.CustomJournal1.CoversText = objJournal.CoversText
        Me.CustomJournal1.BillText = objJournal.BillText
        Me.CustomJournal1.HeaderBackColour = objJournal.HeaderBackColour
        Me.CustomJournal1.HeaderTextColour = objJournal.HeaderTextColour
        Me.CustomJournal1.HeaderFontName = objJournal.HeaderFontName
        Me.CustomJournal1.HeaderFontStyle = objJournal.HeaderFontStyle
        Me.CustomJournal1.ItemSpace = objJournal.ItemSpace

        ' Keys are laid out in the list's key order, left to right and top to bottom on a
        ' KeysAccross by KeysDown grid, starting a new page when the grid is full. Paging arrows
        ' go in the closing cells of the last row, but only once another item is known to follow,
        ' so the final page gets none.
        Me.MainKeyboard.Title = "Select Items"
        Me.MainKeyboard.KeyboardGroupsKeyboard = True
        Dim iCol As Integer = 1
        Dim iRow As Integer = 1
        Dim iPage As Integer = 1
        Dim lKeyBaordNo As Long = 1
        Dim bPlusLeft As Boolean = False
        Dim bPlusRight As Boolean = False
        Dim objKeyboardDet As EposDatabase.cKeyboardDetRec

        ' The loop raises flags after placing an item and acts on them at the start of the next
        ' pass; placing an arrow moves the position on just as an item does.
        If (m_arrPLayLinkPlus IsNot Nothing) AndAlso (m_arrPLayLinkPlus.Count > 0) Then

            Dim oEnum As IDictionaryEnumerator = m_arrPLayLinkPlus.GetEnumerator
            While oEnum.MoveNext = True
                Dim oPair As DictionaryEntry = oEnum.Current
                Dim oObj As cPlayLinkPluRec = CType(oPair.Value, cPlayLinkPluRec)

                ' Left arrow (offset 2), raised only on pages after the first; it takes the cell
                ' right after the item that raised the flag.
                If bPlusLeft Then
                    objKeyboardDet = New EposDatabase.cKeyboardDetRec
                    objKeyboardDet.m_KeyRow = iRow
                    objKeyboardDet.m_KeyCol = iCol
                    objKeyboardDet.m_KeysDown = 1
                    objKeyboardDet.m_KeysRight = 1
                    objKeyboardDet.m_PageNo = iPage
                    objKeyboardDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eLinkPageLinkKey
                    objKeyboardDet.m_KeyColour = cGlobalOptions.GetOption.m_ButtonColour.ToArgb
                    objKeyboardDet.m_TextColour = cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
                    objKeyboardDet.KeyText = String.Empty
                    objKeyboardDet.m_szImageFileName = "LeftArrow.bmp"
                    objKeyboardDet.m_BtnImagePos = CustomControl.Theme.ImagePosition.eCentre
                    objKeyboardDet.m_KeyOffset = 2
                    objKeyboardDet.m_KeyboardNo = lKeyBaordNo
                    Me.MainKeyboard.Init(mainModule.gblOptions.szAppPath, objKeyboardDet.m_KeyboardNo, objKeyboardDet.m_PageNo, objKeyboardDet.m_KeyCol, objKeyboardDet.m_KeyRow,
                            objKeyboardDet.m_TextColour, objKeyboardDet.m_KeyColour, objKeyboardDet.m_KeyType,
                            objKeyboardDet.KeyText, objKeyboardDet.m_KeyOffset, objKeyboardDet.m_KeysRight, objKeyboardDet.m_KeysDown,
                            objKeyboardDet.m_SecurityEnabled, objKeyboardDet.m_SecurityGroups,
                            objKeyboardDet.m_BtnImagePos, objKeyboardDet.m_szImageFileName, objKeyboardDet.m_FontFamily,
                            objKeyboardDet.m_FontSize, objKeyboardDet.m_FontStyle, objKeyboardDet.m_UseItemDescription, objKeyboardDet.CountDownGroup,
                            objKeyboardDet.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.eKeyBoardTypeText, String.Empty, objKeyboardDet.m_eTextAlignment, objKeyboardDet.m_iModifier, objKeyboardDet.m_iPromptGroup)

                    bPlusLeft = False

                    iCol += 1
                    If iCol > Me.MainKeyboard.KeysAccross Then
                        iRow += 1
                        iCol = 1
                    End If

                    If iRow > Me.MainKeyboard.KeysDown Then
                        iCol = 1
                        iRow = 1
                        iPage += 1
                    End If

                End If

                ' Right arrow (offset 1): on page 1 it takes the last cell of the grid, and on
                ' later pages the cell after the left arrow.
                If bPlusRight Then
                    objKeyboardDet = New EposDatabase.cKeyboardDetRec
                    objKeyboardDet.m_KeyRow = iRow
                    objKeyboardDet.m_KeyCol = iCol
                    objKeyboardDet.m_KeysDown = 1
                    objKeyboardDet.m_KeysRight = 1
                    objKeyboardDet.m_PageNo = iPage
                    objKeyboardDet.m_KeyOffset = 1
                    objKeyboardDet.m_KeyboardNo = lKeyBaordNo
                    objKeyboardDet.m_KeyColour = cGlobalOptions.GetOption.m_ButtonColour.ToArgb
                    objKeyboardDet.m_TextColour = cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
                    objKeyboardDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eLinkPageLinkKey
                    objKeyboardDet.KeyText = String.Empty
                    objKeyboardDet.m_szImageFileName = "RightArrow.bmp"
                    objKeyboardDet.m_BtnImagePos = CustomControl.Theme.ImagePosition.eCentre
                    Me.MainKeyboard.Init(mainModule.gblOptions.szAppPath, objKeyboardDet.m_KeyboardNo, objKeyboardDet.m_PageNo, objKeyboardDet.m_KeyCol, objKeyboardDet.m_KeyRow,
                            objKeyboardDet.m_TextColour, objKeyboardDet.m_KeyColour, objKeyboardDet.m_KeyType, objKeyboardDet.KeyText, objKeyboardDet.m_KeyOffset, objKeyboardDet.m_KeysRight, objKeyboardDet.m_KeysDown,
                            objKeyboardDet.m_SecurityEnabled, objKeyboardDet.m_SecurityGroups,
                            objKeyboardDet.m_BtnImagePos, objKeyboardDet.m_szImageFileName, objKeyboardDet.m_FontFamily,
                            objKeyboardDet.m_FontSize, objKeyboardDet.m_FontStyle, objKeyboardDet.m_UseItemDescription, objKeyboardDet.CountDownGroup,
                            objKeyboardDet.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.eKeyBoardTypeText, String.Empty, objKeyboardDet.m_eTextAlignment, objKeyboardDet.m_iModifier, objKeyboardDet.m_iPromptGroup)

                    bPlusRight = False

                    iCol += 1
                    If iCol > Me.MainKeyboard.KeysAccross Then
                        iRow += 1
                        iCol = 1
                    End If

                    If iRow > Me.MainKeyboard.KeysDown Then
                        iCol = 1
                        iRow = 1
                        iPage += 1
                    End If

                End If

                ' The key's offset is the PLU number, which MainKeyboard_OnButtonUp uses to find
                ' the item again in m_arrPLayLinkPlus.
                objKeyboardDet = New EposDatabase.cKeyboardDetRec
                objKeyboardDet.m_FontFamily = cGlobalOptions.GetOption.DefaultFontName
                objKeyboardDet.m_FontSize = GetDefaultFontSize()
                objKeyboardDet.m_FontStyle = FontStyle.Regular
                objKeyboardDet.m_KeyOffset = oObj.m_lPluNo
                objKeyboardDet.m_KeysDown = 1
                objKeyboardDet.m_KeysRight = 1
                objKeyboardDet.KeyText = oObj.m_szDescription
                objKeyboardDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePluKey
                objKeyboardDet.m_PageNo = iPage
                objKeyboardDet.m_KeyCol = iCol
                objKeyboardDet.m_KeyRow = iRow
                objKeyboardDet.m_KeyColour = cGlobalOptions.GetOption.m_ButtonColour.ToArgb
                objKeyboardDet.m_TextColour = cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb

                Me.MainKeyboard.Init(mainModule.gblOptions.szAppPath, objKeyboardDet.m_KeyboardNo, objKeyboardDet.m_PageNo, objKeyboardDet.m_KeyCol, objKeyboardDet.m_KeyRow,
                            objKeyboardDet.m_TextColour, objKeyboardDet.m_KeyColour, objKeyboardDet.m_KeyType,
                            objKeyboardDet.KeyText, objKeyboardDet.m_KeyOffset, objKeyboardDet.m_KeysRight, objKeyboardDet.m_KeysDown,
                            objKeyboardDet.m_SecurityEnabled, objKeyboardDet.m_SecurityGroups,
                            objKeyboardDet.m_BtnImagePos, objKeyboardDet.m_szImageFileName, objKeyboardDet.m_FontFamily,
                            objKeyboardDet.m_FontSize, objKeyboardDet.m_FontStyle, objKeyboardDet.m_UseItemDescription, objKeyboardDet.CountDownGroup,
                            objKeyboardDet.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.eKeyBoardTypeText, oObj.m_szBottomLeftText)

                ' Worked through for a 6 by 6 grid: on page 1, items fill 35 cells and, when a
                ' 36th item exists, a right arrow takes row 6 column 6 before that item opens page
                ' 2 at row 1 column 1. On page 2 and later, an item at row 6 column 4 raises both
                ' flags, so the next item comes after a left arrow in column 5 and a right arrow
                ' in column 6, leaving 34 items per page.
                If iRow = Me.MainKeyboard.KeysDown Then
                    If iCol = Me.MainKeyboard.KeysAccross - 2 Then
                        If iPage > 1 Then
                            bPlusLeft = True
                            bPlusRight = True
                        End If
                    End If
                    If iCol = Me.MainKeyboard.KeysAccross - 1 Then
                        bPlusRight = True
                    End If
                End If

                ' Move one cell on, wrapping to the next row and then to the next page.
                iCol += 1
                If iCol > Me.MainKeyboard.KeysAccross Then
                    iRow += 1
                    iCol = 1
                End If

                If iRow > Me.MainKeyboard.KeysDown Then
                    iCol = 1
                    iRow = 1
                    iPage += 1
                End If

            End While

        End If

        ' Shows page 1 of keyboard 1 once every key is in place.
        Me.MainKeyboard.DrawKeyboard(False, lKeyBaordNo, 1)

        ' Both the text and DateTimeValue are set; the later code reads the date from
        ' DateTimeValue.
        Me.txtBookingDate.Text = dtBookingDate
        Me.txtBookingDate.DateTimeValue = dtBookingDate

        ' Area and time cannot be typed; they are filled only by InitBooking and the enquiry
        ' popups, which also put the matching record in ItemData.
        Me.txtAreaEntry.ISReadonly = True
        Me.txtBookingTime.ISReadonly = True

    End Sub

    ''' <summary>
    ''' Loads the booking given to the constructor into the form and returns how that went. With no
    ''' booking it returns eNoError and only fills in a default area. With a booking reference above
    ''' zero it copies the header fields, finds the start band and area in local tables, fetches the
    ''' booked lines from the service and replays each through AddJournalItem, which rebuilds the
    ''' admissions count, the total and the journal. A header without a reference gives
    ''' eUnknownError, and a detail fetch that returns Nothing gives eCommsError with the service's
    ''' exception text, with the header fields already loaded.
    ''' </summary>
    Public Function InitBooking() As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult

        Dim objRetResults As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
        Dim rstAreas As New EposDatabase.cPlayLinkAreas
        Dim objSelectedArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec = Nothing
        Dim rstSlots As New EposDatabase.cPlayLinkTimeSlots
        Dim objSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot = Nothing

        If m_objLoadFromHeader IsNot Nothing Then
            If (m_objLoadFromHeader.m_lBookingRef > 0) Then
                m_lBookinRef = m_objLoadFromHeader.m_lBookingRef
                m_lClerkID = m_objLoadFromHeader.m_lClerkID
                m_lCustomerNo = m_objLoadFromHeader.m_lCustomerID
                m_dtBookingMadeOn = m_objLoadFromHeader.m_dtBookingMadeOn
                m_eStatus = m_objLoadFromHeader.m_eStatus
                m_dtArriveTime = m_objLoadFromHeader.m_dtArriveTime
                m_dTotalDepositDue = m_objLoadFromHeader.m_dDepositDue
                ' Shows the due amount straight away; the paid amount is held but not shown.
                UpdateDeposit()
                m_dTotalDepositPaid = m_objLoadFromHeader.m_dDepositPaid

                Me.txtTitle.Text = m_objLoadFromHeader.m_szTitle
                Me.txtForeName.Text = m_objLoadFromHeader.m_szFirstName
                Me.txtSurName.Text = m_objLoadFromHeader.m_szLastName
                Me.txtAddress1.Text = m_objLoadFromHeader.m_szAddress1
                Me.txtAddress2.Text = m_objLoadFromHeader.m_szAddress2
                Me.txtAddress3.Text = m_objLoadFromHeader.m_szAddress3
                Me.txtAddress4.Text = m_objLoadFromHeader.m_szAddress4
                Me.txtPostCode.Text = m_objLoadFromHeader.m_szPostcode

                Me.txtTelephone.Text = m_objLoadFromHeader.m_szTelephone

                ' Band and area come from local tables, so the service result below is needed only
                ' for the line items.
                objSlot = rstSlots.GetBand(m_objLoadFromHeader.m_iStartTimeBand)
                objSelectedArea = rstAreas.FindCache(m_objLoadFromHeader.m_iBookingArea)

                objRetResults = m_objService.GetPlayLinkBookingDetail(m_objLoadFromHeader.m_lID)

                If objRetResults IsNot Nothing Then

                    ' On any error code other than eNoError the journal stays empty and the
                    ' service's result is returned as it came.
                    If objRetResults.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError AndAlso objRetResults.m_arrBookingDetail IsNot Nothing Then
                        For Each objDet As SoapApis.PlayLinkReference.cPlayLinkBookingDetRec In objRetResults.m_arrBookingDetail
                            Dim objJLine As EposDatabase.cTransItem = AddJournalItem(objDet.m_iQty, objDet.m_lOffset, objDet.m_dValue, objDet.m_szDescription, objDet.m_iUnits, objDet.m_lClerkID, objDet.m_bCommited, objDet.m_lLineKey, CType(objDet.m_iItemType, EposDatabase.cTransItem.eLineTypes))

                            ' Each replayed line is stored under the same key the journal uses, so
                            ' error correction can find it.
                            m_arrPlus.AddItem(objJLine.Key, objJLine)
                        Next
                    End If
                Else
                    objRetResults = New SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
                    objRetResults.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eCommsError
                    objRetResults.m_szError = m_objService.LastException
                End If
            Else
                objRetResults = New SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
                objRetResults.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eUnknownError
                objRetResults.m_szError = "No Booking Reference"
            End If
        Else
            objRetResults = New SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
            objRetResults.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError
            objRetResults.m_szError = String.Empty

        End If

        ' A new booking, or one whose area is not found in the cache, gets the first area in
        ' Offset order that has AllowBookings set.
        If objSelectedArea Is Nothing Then
            If rstAreas.Open("Select * From PlayLinkAreas Order By Offset", False) = True Then
                While rstAreas.EOF = False
                    objSelectedArea = New EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
                    objSelectedArea.InitFromDataBase(rstAreas)
                    If objSelectedArea.AllowBookings Then Exit While
                    rstAreas.MoveNext()
                End While
            End If

            rstAreas.Close()

        End If

        If objSelectedArea IsNot Nothing Then
            Me.txtAreaEntry.Text = objSelectedArea.Description
            Me.txtAreaEntry.ItemData = objSelectedArea
        End If

        ' The slot's start time is shown first; for a booking with a stored arrival time the text
        ' is then replaced by that time as HH:mm (for example 09:05), while ItemData stays the
        ' band.
        If objSlot IsNot Nothing Then
            Me.txtBookingTime.Text = objSlot.FormattedStartTime
            Me.txtBookingTime.ItemData = objSlot
        End If

        If m_dtArriveTime.Year > 1900 Then
            Me.txtBookingTime.Text = m_dtArriveTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_dtArriveTime.Minute.ToString.PadLeft(2, "0"c)
            Me.txtBookingTime.DateTimeValue = m_dtArriveTime
        End If

        ' Check-in is offered only for a booking in ePulledTrans whose booking date is the
        ' business date, compared by day, month and year so the time of day is ignored.
        Me.btnCheckinParty.Visible = False
        If m_eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.ePulledTrans Then
            If Me.txtBookingDate.DateTimeValue.Day = m_dtBusDate.Day Then
                If Me.txtBookingDate.DateTimeValue.Month = m_dtBusDate.Month Then
                    If Me.txtBookingDate.DateTimeValue.Year = m_dtBusDate.Year Then
                        btnCheckinParty.Visible = True
                    End If
                End If
            End If
        End If

        Return objRetResults
    End Function

    ''' <summary>
    ''' Cancel closes through CloseForm, so the service client is released on this path too.
    ''' </summary>
    Private Sub frmPlayLinkBookingAvailability_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Every close goes through here and disposes the service client once; m_objService is Nothing
    ''' afterwards, so service calls such as GetBookingsForDayArea can only be made before the form
    ''' closes.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If

        MyBase.CloseForm(objResult)
    End Sub


    ''' <summary>
    ''' Asks to confirm deletion of the loaded booking, taking button 1 as Yes. On Yes the form
    ''' closes with Abort, which lets a caller tell a delete from a save, and ReturnData carries at
    ''' least the booking reference and made-on date. Returns False when the user declines, leaving
    ''' the form open.
    ''' </summary>
    Private Function OnDelete() As Boolean
        Dim objFrm As New frmMsgBox("Delete", "Delete Booking " & m_objLoadFromHeader.m_lBookingRef)
        objFrm.initYesNo()
        objFrm.ShowDialog()
        Dim iBtn As eButtonSelected = objFrm.ButtonSelected
        objFrm.Dispose()

        If iBtn = eButtonSelected.eButton1 Then
            ' A record already built by an earlier OnSave attempt is kept as it is.
            If m_objRet Is Nothing Then
                m_objRet = New EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec
                m_objRet.m_objHeader.m_dtBookingMadeOn = m_dtBookingMadeOn
                m_objRet.m_objHeader.m_lBookingRef = m_lBookinRef
            End If
            Me.CloseForm(System.Windows.Forms.DialogResult.Abort)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validates the form, builds the booking record in m_objRet and closes with OK, or shows the
    ''' first failing reason and returns False with the form still open. Checks run in this order: a
    ''' first or last name, a time slot, an area, at least one capacity unit, the area's minimum
    ''' booking quantity, then capacity and booking limits through IsBookingTimeValid. Example: an
    ''' area with MinBookingQty 10 and lines adding up to 8 units gives the message for a minimum of
    ''' 10.
    ''' </summary>
    Private Function OnSave() As Boolean

        Dim szMessage As String = String.Empty

        ' Either name alone is enough; only both empty fails.
        If (Me.txtSurName.Text & Me.txtForeName.Text).Length > 0 Then
            If Me.txtBookingTime.ItemData IsNot Nothing Then
                m_objSelectedSlot = Me.txtBookingTime.ItemData
                If m_objSelectedSlot IsNot Nothing Then
                    Dim objSelectedArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec = Me.txtAreaEntry.ItemData
                    If objSelectedArea IsNot Nothing Then
                        m_objSelctedArea = objSelectedArea
                        If m_iQty > 0 Then
                            If m_objSelctedArea Is Nothing Then
                                szMessage = "No Area Selected"
                            Else
                                ' A minimum of zero means no minimum.
                                If m_objSelctedArea.MinBookingQty <> 0 Then
                                    If m_iQty < m_objSelctedArea.MinBookingQty Then
                                        szMessage = "Area Has Minimum Booking Qty Of " & m_objSelctedArea.MinBookingQty
                                    End If
                                End If
                            End If

                            If szMessage.Length = 0 Then

                                ' An existing booking keeps its original clerk; a new one takes
                                ' the current clerk.
                                If m_lClerkID < 1 Then
                                    m_lClerkID = mainModule.gblOptions.objCurrentClerk.ClerkID
                                End If

                                ' A made-on year of 1900 or earlier means it was never set, so a
                                ' new booking is stamped with the current time.
                                If m_dtBookingMadeOn.Year <= 1900 Then
                                    m_dtBookingMadeOn = Date.Now
                                End If

                                ' Saving an advance booking moves it to ePulledTrans, the status
                                ' that check-in requires.
                                If m_eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.eAdvanceBooking Then
                                    m_eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.ePulledTrans
                                End If

                                m_objRet = New EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec
                                m_objRet.m_objHeader.m_szTitle = Me.txtTitle.Text
                                m_objRet.m_objHeader.m_lBookingRef = m_lBookinRef
                                m_objRet.m_objHeader.m_szAddress1 = Me.txtAddress1.Text
                                m_objRet.m_objHeader.m_szAddress2 = Me.txtAddress2.Text
                                m_objRet.m_objHeader.m_szAddress3 = Me.txtAddress3.Text
                                m_objRet.m_objHeader.m_szAddress4 = Me.txtAddress4.Text
                                m_objRet.m_objHeader.m_szFirstName = Me.txtForeName.Text
                                m_objRet.m_objHeader.m_szPostcode = Me.txtPostCode.Text
                                m_objRet.m_objHeader.m_szLastName = Me.txtSurName.Text
                                m_objRet.m_objHeader.m_szTelephone = Me.txtTelephone.Text

                                m_objRet.m_objHeader.m_dtBookingMadeOn = m_dtBookingMadeOn
                                If m_objSelctedArea IsNot Nothing Then m_objRet.m_objHeader.m_iBookingArea = m_objSelctedArea.m_iOffset
                                ' Arrival joins the booking date with the band's start hour and
                                ' minute, seconds zero; for booking day D and a band starting
                                ' 10:30 it is D at 10:30:00.
                                m_objRet.m_objHeader.m_dtArriveTime = New DateTime(Me.txtBookingDate.DateTimeValue.Year, Me.txtBookingDate.DateTimeValue.Month, Me.txtBookingDate.DateTimeValue.Day, m_objSelectedSlot.m_dtStartTime.Hour, m_objSelectedSlot.m_dtStartTime.Minute, 0)
                                m_objRet.m_objHeader.m_dtBusDate = Me.txtBookingDate.DateTimeValue
                                m_objRet.m_objHeader.m_eStatus = m_eStatus
                                m_objRet.m_objHeader.m_iPlayDurationMin = m_objSelctedArea.PlayDuration
                                m_objRet.m_objHeader.m_iStartTimeBand = m_objSelectedSlot.m_iBandNo
                                m_objRet.m_objHeader.m_iTotalUnits = m_iQty
                                m_objRet.m_objHeader.m_lBookingRef = m_lBookinRef
                                m_objRet.m_objHeader.m_lClerkID = m_lClerkID
                                m_objRet.m_objHeader.m_lCustomerID = m_lCustomerNo
                                m_objRet.m_objArea = m_objSelctedArea
                                m_objRet.m_objSlot = m_objSelectedSlot
                                m_objRet.m_objHeader.m_dDepositDue = m_dTotalDepositDue
                                m_objRet.m_objHeader.m_dDepositPaid = m_dTotalDepositPaid
                                m_objRet.m_bPullTransaction = m_bPullTransaction
                                m_objRet.m_objHeader.m_dTotalCost = CDbl(m_dTotal)

                                ' Lines are copied in m_arrPlus order into an array grown one slot
                                ' at a time; Nothing entries are skipped without leaving gaps, and
                                ' with no lines m_arrDetails stays as the new record left it.
                                Dim iPos As Integer = 0
                                Dim objJLine As EposDatabase.cTransItem
                                For Each objJLine In m_arrPlus.Items
                                    If objJLine IsNot Nothing Then
                                        If iPos = 0 Then
                                            ReDim m_objRet.m_arrDetails(iPos)
                                        Else
                                            ReDim Preserve m_objRet.m_arrDetails(iPos)
                                        End If
                                        m_objRet.m_arrDetails(iPos) = New EposDatabase.cPlayLinkBookingsDet.cPlayLinkBookingsDetRec
                                        m_objRet.m_arrDetails(iPos).m_lBookingRef = m_objRet.m_objHeader.m_lBookingRef
                                        m_objRet.m_arrDetails(iPos).m_dtBusDate = Me.txtBookingDate.DateTimeValue
                                        m_objRet.m_arrDetails(iPos).m_bCommited = objJLine.JournalWritten
                                        m_objRet.m_arrDetails(iPos).m_dValue = objJLine.TotalValue
                                        m_objRet.m_arrDetails(iPos).m_eItemType = objJLine.LineType
                                        m_objRet.m_arrDetails(iPos).m_iQty = objJLine.Quantity
                                        m_objRet.m_arrDetails(iPos).m_lClerkID = objJLine.ClerkSoldItem
                                        m_objRet.m_arrDetails(iPos).m_lOffset = objJLine.Offset
                                        ' m_iUnits takes the capacity units, which AddJournalItem
                                        ' keeps in MajorGroup.
                                        m_objRet.m_arrDetails(iPos).m_iUnits = objJLine.MajorGroup
                                        m_objRet.m_arrDetails(iPos).m_szDescription = objJLine.Description
                                        m_objRet.m_arrDetails(iPos).m_lLineKey = objJLine.LineKey

                                        ' A corrected line is saved as an info line, so when the
                                        ' booking is loaded again AddJournalItem leaves its units
                                        ' and value out.
                                        If objJLine.ErrorCorrected = True Then
                                            m_objRet.m_arrDetails(iPos).m_eItemType = EposDatabase.cTransItem.eLineTypes.eInfoString
                                        End If

                                        iPos += 1
                                    End If
                                Next

                                ' Capacity is checked only after every field check has passed; a
                                ' failure leaves the form open with the invalid times message.
                                If Me.IsBookingTimeValid() = True Then
                                    Me.CloseForm(System.Windows.Forms.DialogResult.OK)
                                Else
                                    szMessage = "Invalid Booking Times"
                                End If
                            End If
                        Else
                            szMessage = "No Admissions"
                        End If

                    Else
                        szMessage = "No Area Selected"
                    End If
                Else
                    szMessage = "No Time Slot Selected"
                End If
            Else
                szMessage = "No Time Slot Selected"
            End If
        Else
            szMessage = "No Customer Information"
        End If

        If szMessage.Length > 0 Then
            Dim objFrm As New frmMsgBox("Error", szMessage)
            objFrm.initOK()
            objFrm.ShowDialog()
            objFrm.Dispose()
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The Delete and OK events run OnDelete and OnSave; their return values are not needed here
    ''' because each closes the form itself on success.
    ''' </summary>
    Private Sub frmPlayLinkBookingAvailability_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        OnDelete()
    End Sub

    Private Sub frmPlayLinkBooking_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSave()
    End Sub

    Private Sub RefreshBookings()
        If Me.txtAreaEntry.ItemData IsNot Nothing Then
            If TypeOf (Me.txtAreaEntry.ItemData) Is EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec Then
                Dim objNewArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec = Me.txtAreaEntry.ItemData
            End If
        End If

    End Sub

    Private Sub txtArea_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs)
        RefreshBookings()
    End Sub

    ''' <summary>
    ''' Creates a transaction line, folds it into the running units and total, updates the journal's
    ''' admissions message and subtotal, and adds it to the journal under the line's Key. Used both
    ''' for items pressed on the keyboard and for lines replayed from a stored booking; the caller
    ''' stores the returned line in m_arrPlus.
    ''' </summary>
    Private Function AddJournalItem(ByVal iQty As Integer, ByVal lOffset As Long, ByVal dTotalVal As Double, ByVal szDesc As String, ByVal iUnits As Integer, ByVal lClerkSoldItem As Long,
            ByVal bCommited As Boolean, ByVal lLineKey As Long, ByVal eLineType As EposDatabase.cTransItem.eLineTypes) As EposDatabase.cTransItem
        Dim objRetRec As New EposDatabase.cTransItem

        objRetRec.Quantity = iQty
        objRetRec.Offset = lOffset
        objRetRec.TotalValue = dTotalVal
        objRetRec.LineType = eLineType
        objRetRec.Description = szDesc
        objRetRec.MajorGroup = iUnits 'Actually Stores The Capacity Unit
        objRetRec.ClerkSoldItem = lClerkSoldItem
        objRetRec.JournalWritten = bCommited

        ' A stored line key is kept; for new lines (key 0) the new item's own key stays.
        If lLineKey > 0 Then objRetRec.LineKey = lLineKey

        ' m_iQty sums capacity units, not item quantities. Items with no capacity unit add nothing
        ' to admissions, capacity checks or MinBookingQty, and nor do info lines (error-corrected
        ' lines as saved), whose units and value were taken off when they were corrected.
        If objRetRec.LineType <> EposDatabase.cTransItem.eLineTypes.eInfoString Then m_iQty += objRetRec.MajorGroup

        ' PLU lines add to the running total, info lines leave it, and every other line type
        ' subtracts from it.
        If objRetRec.LineType = EposDatabase.cTransItem.eLineTypes.ePlu Then
            m_dTotal += CDec(objRetRec.TotalValue)
        ElseIf objRetRec.LineType <> EposDatabase.cTransItem.eLineTypes.eInfoString Then
            m_dTotal -= CDec(objRetRec.TotalValue)
        End If

        ' Example: adding a 4-unit line to an existing 6 units shows 10 Admissions.
        Me.CustomJournal1.SetMessage(False, CStr(m_iQty) & " Admissions")

        Me.CustomJournal1.SubTotal = CDbl(m_dTotal)

        Dim objJournalItem As New CustomControl.CustomJournal.CJournalItem(CustomControl.CustomJournal.CJournalItem.eJournalLineType.eStandardFont, _
                    objRetRec.FontName, objRetRec.FontSize, objRetRec.FontColour, objRetRec.BackColour, szDesc, objRetRec.LineType, _
                    objRetRec.CompCode, objRetRec.SoldAsCondiment, objRetRec.CurrencySymbol, objRetRec.JournalWritten, objRetRec.Offset, _
                    objRetRec.FormatValueAsLong, objRetRec.ValueColoumHidden, objRetRec.QuantityColoumHidden, objRetRec.AltDescription, _
                    objRetRec.SizeDescriptionOnJournal, objRetRec.AdjustedTimes, objRetRec.ItemHeld, objRetRec.DateTimeSold, objRetRec.SentToKPKV, objRetRec.LinkedPluModGUID)
        Me.CustomJournal1.AddItem(objJournalItem, objRetRec.Key, objRetRec.Quantity, objRetRec.TotalValueIgnoreComps, objRetRec.ErrorCorrected, True, True, False)

        Return objRetRec
    End Function


    ''' <summary>
    ''' Sells one item: finds the pressed key's PLU number in m_arrPLayLinkPlus, asks for a
    ''' quantity, and adds a journal line worth quantity times price carrying quantity times the
    ''' item's capacity units. A key not in the list, a cancelled entry or a quantity of zero adds
    ''' nothing. The item's deposit rule then updates the deposit due.
    ''' </summary>
    Private Sub MainKeyboard_OnButtonUp(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles MainKeyboard.OnButtonUp

        Dim objPlayLinkPlu As cPlayLinkPluRec = Nothing
        Dim iQty As Integer

        If m_arrPLayLinkPlus IsNot Nothing Then
            If m_arrPLayLinkPlus.ContainsKey(e.Key.KeyOffset) Then
                objPlayLinkPlu = CType(m_arrPLayLinkPlus(e.Key.KeyOffset), cPlayLinkPluRec)
            Else
                objPlayLinkPlu = Nothing
            End If
        Else
            objPlayLinkPlu = Nothing
        End If

        If objPlayLinkPlu IsNot Nothing Then

            Dim objFrm As New frmEntry("Enter Qty", cMagCardConfig.eNumCardTypes.eLoyaltyCard, 3, False, False)
            objFrm.ShowDialog()

            If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                iQty = objFrm.ReturnInt
            End If
            objFrm.Dispose()
            objFrm = Nothing

            If iQty > 0 Then

                Dim iOrgQty As Integer = m_iQty


                Dim iCapacityUnit As Integer
                If objPlayLinkPlu.m_iCapacityUnit > 0 Then
                    ' Example: 3 items using 2 units each add 6 units; a unit of zero or less adds
                    ' none.
                    iCapacityUnit = objPlayLinkPlu.m_iCapacityUnit * iQty
                Else
                    iCapacityUnit = 0
                End If
                Dim objItem As EposDatabase.cTransItem = AddJournalItem(iQty, e.Key.KeyOffset, CDbl(iQty * objPlayLinkPlu.m_dPrice), objPlayLinkPlu.m_szDescription, iCapacityUnit, mainModule.gblOptions.objCurrentClerk.ClerkID, False, 0, EposDatabase.cTransItem.eLineTypes.ePlu)
                Dim dDepositValue As Double = 0

                If objItem IsNot Nothing Then
                    If objPlayLinkPlu.m_dDepositValue <> 0.0 Then
                        Select Case objPlayLinkPlu.m_eDepositType
                            ' ePercentage adds that percentage of this line's value: a 45.00 line
                            ' at 10 adds 4.50.
                            Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.ePercentage
                                dDepositValue = (objItem.TotalValue / 100) * objPlayLinkPlu.m_dDepositValue
                            ' eQty adds the flat deposit once for the line, whatever quantity was
                            ' entered.
                            Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.eQty
                                dDepositValue = objPlayLinkPlu.m_dDepositValue
                            ' eAmount sets the whole deposit due to the fixed amount once the
                            ' running total reaches it, and to zero below it, replacing any
                            ' earlier figure. Example: with a fixed 50.00, a total of 30.00 gives
                            ' 0 and a total of 60.00 gives 50.00.
                            Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.eAmount
                                If CDbl(m_dTotal) >= objPlayLinkPlu.m_dDepositValue Then
                                    m_dTotalDepositDue = objPlayLinkPlu.m_dDepositValue
                                Else
                                    m_dTotalDepositDue = 0
                                End If
                                UpdateDeposit()
                                dDepositValue = 0
                            ' ePercentageAmount sets the deposit due to that percentage of the
                            ' whole running total: 80.00 at 25 gives 20.00.
                            Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.ePercentageAmount
                                Dim dDepositAmount As Double = (m_dTotal / 100) * objPlayLinkPlu.m_dDepositValue
                                If CDbl(m_dTotal) >= dDepositAmount Then
                                    m_dTotalDepositDue = dDepositAmount
                                Else
                                    m_dTotalDepositDue = 0
                                End If
                                UpdateDeposit()
                                dDepositValue = 0
                        End Select

                    End If
                End If

                ' Only the additive types reach here, rounded to two places before being added.
                If dDepositValue <> 0 Then
                    m_dTotalDepositDue += Math.Round(dDepositValue, 2)
                    UpdateDeposit()
                End If

                m_arrPlus.AddItem(objItem.Key, objItem)

                If m_iQty <> iOrgQty Then
                    RefreshBookings()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds or creates a customer and copies their details into the form. From the search popup,
    ''' OK with no edit mode takes the selected customer, eAddNew opens the add form, and eEdit
    ''' opens the edit form on the selected customer, which is kept even if that edit is cancelled.
    ''' If the search popup cannot initialise, the add/edit form opens in its eNone mode instead.
    ''' Only a customer obtained this way changes m_lCustomerNo and the boxes.
    ''' </summary>
    Private Sub btnFindCustomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindCustomer.Click

        Dim szError As String = String.Empty
        Dim objCustomer As EposDatabase.cCustomerInfo = Nothing

        Dim objFrm As New frmLoyaltyCustomerSearch(eCustomerSearchType.ePlayLinkNo, True, True, True)
        If objFrm.Init(Nothing, szError) Then
            objFrm.Width = Me.Width + 50
            objFrm.Height = Me.Height + 50

            objFrm.ShowDialog()

            If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                If objFrm.EditMode <> frmLoyaltyCustomerSearch.eEditMode.eNone Then
                    Select Case objFrm.EditMode
                        Case frmLoyaltyCustomerSearch.eEditMode.eAddNew
                            Dim objFrmAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, mainModule.gblOptions.szAppPath, eCustomerSearchType.ePlayLinkNo, cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.cThisECR, True, True, Nothing, False, eUpdateMode.eAddNewCustomer)
                            objFrmAddEdit.ShowDialog()
                            If objFrmAddEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                                objCustomer = objFrmAddEdit.SelectedCustomer
                            End If
                            objFrmAddEdit.Dispose()
                            objFrmAddEdit = Nothing
                        Case frmLoyaltyCustomerSearch.eEditMode.eEdit
                            Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem = objFrm.SelectedItem
                            If objListItem IsNot Nothing Then
                                Dim objItemCustomer As EposDatabase.cCustomerInfo = objListItem.ItemData
                                If objItemCustomer IsNot Nothing Then
                                    objCustomer = objItemCustomer
                                    Dim objFrmAddEdit As New frmCustomerAddEdit(objCustomer, cGlobalOptions.GetOption.LocationCode, mainModule.gblOptions.szAppPath, eCustomerSearchType.ePlayLinkNo, cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.cThisECR, True, True, Nothing, False, eUpdateMode.eEditCustomer)
                                    objFrmAddEdit.ShowDialog()
                                    If objFrmAddEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                                        objCustomer = objFrmAddEdit.SelectedCustomer
                                    End If
                                    objFrmAddEdit.Dispose()
                                    objFrmAddEdit = Nothing
                                End If
                            End If
                    End Select
                Else
                    Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem = objFrm.SelectedItem
                    If objListItem IsNot Nothing Then
                        Dim objItemCustomer As EposDatabase.cCustomerInfo = objListItem.ItemData
                        If objItemCustomer IsNot Nothing Then
                            objCustomer = objItemCustomer
                        End If
                    End If
                End If


            End If
        Else
            Dim objFrmAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, mainModule.gblOptions.szAppPath, eCustomerSearchType.ePlayLinkNo, cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.cThisECR, False, False, Nothing, True, eUpdateMode.eNone)
            objFrmAddEdit.ShowDialog()
            If objFrmAddEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                objCustomer = objFrmAddEdit.SelectedCustomer
            End If
            objFrmAddEdit.Dispose()
            objFrmAddEdit = Nothing
        End If
        objFrm.Dispose()
        objFrm = Nothing


        If objCustomer IsNot Nothing Then
            m_lCustomerNo = objCustomer.m_lCustomerNo
            Me.txtTitle.Text = objCustomer.m_szTitle
            Me.txtSurName.Text = objCustomer.m_szLastName
            Me.txtForeName.Text = objCustomer.m_szFirstName
            Me.txtAddress1.Text = objCustomer.m_szAddress1
            Me.txtAddress2.Text = objCustomer.m_szAddress2
            Me.txtAddress3.Text = objCustomer.m_szAddress3
            Me.txtAddress4.Text = objCustomer.m_szAddress4
            Me.txtPostCode.Text = objCustomer.m_szPostCode
            ' Date of birth, mobile and email are shown here but OnSave does not copy them into
            ' the booking header.
            Me.dtDOB.Text = objCustomer.m_dtDOB
            Me.txtTelephone.Text = objCustomer.m_szPhone
            Me.txtMobile.Text = objCustomer.m_szMobile
            Me.txtEmail.Text = objCustomer.m_szEmail
        End If


    End Sub

    ''' <summary>
    ''' Applies the same status and date rule as the button's visibility, sets m_bPullTransaction so
    ''' the saved record carries it, then saves; if the save fails the form stays open and the flag
    ''' stays set.
    ''' </summary>
    Private Sub btnCheckinParty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckinParty.Click
        If m_eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.ePulledTrans Then
            If Me.txtBookingDate.DateTimeValue.Day = m_dtBusDate.Day Then
                If Me.txtBookingDate.DateTimeValue.Month = m_dtBusDate.Month Then
                    If Me.txtBookingDate.DateTimeValue.Year = m_dtBusDate.Year Then
                        m_bPullTransaction = True
                        If OnSave() = True Then Me.CloseForm(System.Windows.Forms.DialogResult.OK)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Error-corrects the selected item line: removes it from the journal, flags the stored line as
    ''' error-corrected so OnSave writes it as an info line, takes its units and value off the
    ''' running figures, and reverses its deposit. Only PLU journal lines can be corrected here.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnErrorCorrect.Click
        Dim objItem As CustomControl.CustomJournal.CJournalItem = CustomJournal1.SelectedItem
        If objItem IsNot Nothing Then
            If objItem.LineType = CustomControl.CustomJournal.eLineTypes.ePlu Then

                Dim objPlayLinkPlu As cPlayLinkPluRec = Nothing
                Dim szJournalKey As String
                szJournalKey = objItem.VisibleKey
                CustomJournal1.RemoveItem(szJournalKey)

                If m_arrPlus.Contains(szJournalKey) Then
                    Dim objErrItem As EposDatabase.cTransItem = m_arrPlus.Item(szJournalKey)
                    If objErrItem IsNot Nothing Then
                        objErrItem.CorrectedStatus = EposDatabase.cTransItem.eCorrectionType.eErrorCorrected

                        ' Example: correcting a 6-unit line out of 10 units shows 4 Admissions.
                        m_iQty -= objErrItem.MajorGroup

                        If objErrItem.LineType = EposDatabase.cTransItem.eLineTypes.eDiscount Then
                            m_dTotal += objErrItem.TotalValue
                        Else
                            m_dTotal -= objErrItem.TotalValue
                        End If

                        Me.CustomJournal1.SetMessage(False, CStr(m_iQty) & " Admissions")
                        Me.CustomJournal1.SubTotal = CDbl(m_dTotal)

                        ' Remove Deposit Value
                        If m_arrPLayLinkPlus IsNot Nothing Then
                            If m_arrPLayLinkPlus.ContainsKey(objErrItem.Offset) Then
                                objPlayLinkPlu = CType(m_arrPLayLinkPlus(objErrItem.Offset), cPlayLinkPluRec)
                            Else
                                objPlayLinkPlu = Nothing
                            End If
                        Else
                            objPlayLinkPlu = Nothing
                        End If

                        ' The deposit is reversed with the rule used when the line was added: the
                        ' line's percentage or the flat amount is taken off, while the fixed and
                        ' whole-total types are recomputed from the reduced total.
                        If objPlayLinkPlu IsNot Nothing Then
                            Dim dDepositValue As Double = 0.0
                            If objPlayLinkPlu.m_dDepositValue <> 0.0 Then
                                Select Case objPlayLinkPlu.m_eDepositType
                                    Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.ePercentage
                                        dDepositValue = (objErrItem.TotalValue / 100) * objPlayLinkPlu.m_dDepositValue
                                    Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.eQty
                                        dDepositValue = objPlayLinkPlu.m_dDepositValue
                                    Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.eAmount
                                        If CDbl(m_dTotal) >= objPlayLinkPlu.m_dDepositValue Then
                                            m_dTotalDepositDue = objPlayLinkPlu.m_dDepositValue
                                        Else
                                            m_dTotalDepositDue = 0
                                        End If
                                        UpdateDeposit()
                                        dDepositValue = 0
                                    Case EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec.eDepositType.ePercentageAmount
                                        ' Example: if the total is 40.00 after correction, a 25
                                        ' setting makes the deposit due 10.00.
                                        Dim dDepositAmount As Double = (m_dTotal / 100) * objPlayLinkPlu.m_dDepositValue
                                        If CDbl(m_dTotal) >= dDepositAmount Then
                                            m_dTotalDepositDue = dDepositAmount
                                        Else
                                            m_dTotalDepositDue = 0
                                        End If
                                        UpdateDeposit()
                                        dDepositValue = 0
                                End Select
                            End If
                            If dDepositValue <> 0 Then
                                m_dTotalDepositDue -= Math.Round(dDepositValue, 2)
                                UpdateDeposit()
                            End If
                        End If

                    End If
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Every change to m_dTotalDepositDue must be followed by this, so the label shows the current
    ''' figure.
    ''' </summary>
    Private Sub UpdateDeposit()
        lblDeposit.Text = cUtilities.FormatDouble(m_dTotalDepositDue)
    End Sub

    ''' <summary>
    ''' Lists bookable areas (AllowBookings set) in Offset order and, on OK, puts the chosen area
    ''' into the area box's ItemData and text. Choosing a new area does not clear the chosen time;
    ''' IsBookingTimeValid checks the time against the new area on save.
    ''' </summary>
    Private Sub txtAreaEntry_OnEnquiry(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAreaEntry.OnEnquiry
        Dim objFrm As New frmListSelection

        objFrm.Title = cUsrTxt.Txt("Select Area")

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        Dim rstData As New EposDatabase.cPlayLinkAreas

        If rstData.Open("Select * From PlayLinkAreas Order By Offset", False) = True Then
            While rstData.EOF = False
                Dim objData As New EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
                objData.InitFromDataBase(rstData)
                If objData.AllowBookings Then
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.ItemData = objData
                    ' Column 1 shows the offset and column 2 the description; the area record
                    ' itself is kept in ItemData.
                    objItem.SetItem(1, 1, rstData.LongValue("Offset"))
                    objItem.SetItem(2, 1, rstData.Fields("Description"))
                    objFrm.AddItem(objItem)
                End If

                rstData.MoveNext()
            End While
        End If

        rstData.Close()

        objFrm.ShowDialog()

        If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
            Me.txtAreaEntry.ItemData = objFrm.SelectedItem
            Me.txtAreaEntry.Text = CType(objFrm.SelectedItem, EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec).Description
        End If

        objFrm.Dispose()
        objFrm = Nothing

    End Sub

    ''' <summary>
    ''' After a new date is picked, retitles the form and shows check-in only when the new date is
    ''' the business date. Unlike InitBooking this does not look at the status, but the button's
    ''' click handler checks it.
    ''' </summary>
    Private Sub txtBookingDate_OnPopUpOK(ByVal sender As Object, ByVal e As CustomControl.InputBox.cInputEventArgs) Handles txtBookingDate.OnPopUpOK
        Me.Title = "Booking Availability For " & EposDatabase.cUtilities.FormatDateString(Me.txtBookingDate.DateTimeValue, False, "/")
        RefreshBookings()
        Me.btnCheckinParty.Visible = False
        If Me.txtBookingDate.DateTimeValue.Day = m_dtBusDate.Day Then
            If Me.txtBookingDate.DateTimeValue.Month = m_dtBusDate.Month Then
                If Me.txtBookingDate.DateTimeValue.Year = m_dtBusDate.Year Then
                    btnCheckinParty.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the chosen area, date and slot can take this booking, using the same tally
    ''' as the time list. Existing bookings for the area and day are spread over every band their
    ''' play duration covers, leaving out this booking's own stored copy. The start band must have
    ''' room for m_iQty units and fewer bookings than MaxBookingsPerSlot, and no band this booking
    ''' would cover may already be at that limit. With no area or no slot chosen the result is
    ''' False.
    ''' </summary>
    Private Function IsBookingTimeValid() As Boolean

        Dim bIsValid As Boolean = False

        Dim arrBooked As New Hashtable

        Dim objArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
        ' The global capacity applies unless the area sets its own above zero; a capacity of zero
        ' means no unit limit, and a MaxBookingsPerSlot of zero means no booking limit.
        Dim iMaxCapacity As Integer = cGlobalOptions.GetOption.PlayLinkMaxCapacity
        Dim iMaxBookings As Integer = 0
        Dim objSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot = Me.txtBookingTime.ItemData

        If Me.txtAreaEntry.ItemData IsNot Nothing Then
            objArea = CType(Me.txtAreaEntry.ItemData, EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec)
            If objArea IsNot Nothing Then

                If objArea.MaxCapacity > 0 Then iMaxCapacity = objArea.MaxCapacity
                iMaxBookings = objArea.MaxBookingsPerSlot

                Dim objBand As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot

                ' One empty tally per band, keyed by band number, so counts can be added by band
                ' below.
                For Each objBand In m_rstPlayLinkTimeSlots.Slots
                    Dim objTotals As New EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal
                    objTotals.Init(objBand)
                    arrBooked.Add(objTotals.m_iBandNo, objTotals)
                Next

                ' Span used for this booking: the area's play time, else the global slot length,
                ' else 15 minutes.
                Dim iBookingTime As Integer = objArea.PlayDuration
                If iBookingTime < 1 Then iBookingTime = cGlobalOptions.GetOption.PlayLinkSlotDuration
                If iBookingTime < 1 Then iBookingTime = 15

                Dim arrSlots As ArrayList
                Dim arrS As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot
                Dim bSkipNoAdmission As Boolean = False
                Dim objBookings As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
                objBookings = GetBookingsForDayArea(objArea.m_iOffset, Me.txtBookingDate.DateTimeValue)

                ' If the fetch fails, no existing bookings are counted and the bands are checked
                ' as if empty.
                If objBookings.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                    If objBookings.m_arrBookings IsNot Nothing Then

                        For Each objItem As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec In objBookings.m_arrBookings

                            ' A booking whose arrival time falls in no band is not counted.
                            objBand = m_rstPlayLinkTimeSlots.GetSlot(objItem.m_dtArriveTime)
                            If objBand IsNot Nothing Then
                                ' Example: a booking arriving in the 10:00 band with 60 minutes of
                                ' play adds its units and reference to each band that GetSlots
                                ' returns for that span.
                                arrSlots = m_rstPlayLinkTimeSlots.GetSlots(objBand, objItem.m_iPlayDurationMin)
                                bSkipNoAdmission = False
                                If m_objLoadFromHeader IsNot Nothing Then
                                    ' When editing, the stored copy of this booking is skipped by
                                    ' reference, so its old units do not count against its new
                                    ' ones.
                                    If m_objLoadFromHeader.m_lBookingRef = objItem.m_lBookingRef Then
                                        bSkipNoAdmission = True
                                    End If
                                End If
                                If bSkipNoAdmission = False Then
                                    For Each arrS In arrSlots
                                        If arrBooked.ContainsKey(arrS.m_iBandNo) Then
                                            Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(arrS.m_iBandNo)
                                            objTotals.m_iUsed += objItem.m_iTotalUnits
                                            objTotals.AddBooking(objItem.m_lBookingRef)
                                        End If
                                    Next
                                End If
                            End If

                        Next


                    End If

                End If


                If objSlot IsNot Nothing Then
                    ' Example: capacity 50 with 42 units already in this band leaves 8, so 10
                    ' units fail and 8 pass.
                    Dim iAvailable As Integer = iMaxCapacity
                    Dim iBookings As Integer = 0
                    If arrBooked.ContainsKey(objSlot.m_iBandNo) Then
                        Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(objSlot.m_iBandNo)
                        iAvailable -= objTotals.m_iUsed
                        iBookings += objTotals.Bookings
                    End If

                    Dim bCapacityValid As Boolean = True
                    If iMaxCapacity > 0 Then
                        If iAvailable < m_iQty Then
                            bCapacityValid = False
                        End If
                    End If
                    ' Example: with a limit of 2 bookings, a band that already holds 2 fails.
                    If iMaxBookings > 0 Then
                        If iBookings >= iMaxBookings Then
                            bCapacityValid = False
                        End If
                    End If

                    Dim bCapacityInValid As Boolean = False

                    If bCapacityValid Then
                        ' Units are checked only in the start band, but the booking limit is
                        ' checked in every band the new booking would cover.
                        arrSlots = m_rstPlayLinkTimeSlots.GetSlots(objSlot, iBookingTime)
                        If iMaxBookings > 0 Then
                            For Each arrS In arrSlots
                                If arrBooked.ContainsKey(arrS.m_iBandNo) Then
                                    Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(arrS.m_iBandNo)
                                    If objTotals.Bookings >= iMaxBookings Then
                                        bCapacityInValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                    If bCapacityValid = True AndAlso bCapacityInValid = False Then
                        bIsValid = True
                    End If


                End If

            End If

        End If

        Return bIsValid

    End Function

    ''' <summary>
    ''' Lists the day's bands for the chosen area with their availability and, on OK, puts the
    ''' chosen band into the time box. It repeats the tally from IsBookingTimeValid, then hides
    ''' bands outside the area's booking hours and bands that have already started. With no area
    ''' chosen the list is empty and shows No Availability.
    ''' </summary>
    Private Sub txtBookingTime_OnEnquiry(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBookingTime.OnEnquiry
        Dim objFrm As New frmListSelection
        objFrm.Title = cUsrTxt.Txt("Select Booking Time For " & EposDatabase.cUtilities.FormatDateString(Me.txtBookingDate.DateTimeValue, False, "/"))
        objFrm.AddCol(1, "XXX:XXX", "Time")
        objFrm.AddCol(2, "AVAILABLEXX", "Available")
        objFrm.ShowHeaders = True
        objFrm.ItemPadding(12)
        objFrm.NoRecordsText = "No Availability"

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        Dim arrBooked As New Hashtable

        Dim objArea As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec
        Dim iMaxCapacity As Integer = cGlobalOptions.GetOption.PlayLinkMaxCapacity
        Dim iMaxBookings As Integer = 0
        Dim objCurrentSlot As CustomControl.RoundedListview.RoundedListViewItem = Nothing
        Dim objSlot As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot = Me.txtBookingTime.ItemData


        If Me.txtAreaEntry.ItemData IsNot Nothing Then
            objArea = CType(Me.txtAreaEntry.ItemData, EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec)
            If objArea IsNot Nothing Then

                If objArea.MaxCapacity > 0 Then iMaxCapacity = objArea.MaxCapacity
                iMaxBookings = objArea.MaxBookingsPerSlot

                Dim objBand As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot

                For Each objBand In m_rstPlayLinkTimeSlots.Slots
                    Dim objTotals As New EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal
                    objTotals.Init(objBand)
                    arrBooked.Add(objTotals.m_iBandNo, objTotals)
                Next

                Dim iBookingTime As Integer = objArea.PlayDuration
                If iBookingTime < 1 Then iBookingTime = cGlobalOptions.GetOption.PlayLinkSlotDuration
                If iBookingTime < 1 Then iBookingTime = 15

                Dim arrSlots As ArrayList
                Dim arrS As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot

                Dim bSkipNoAdmission As Boolean = False
                Dim objBookings As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
                objBookings = GetBookingsForDayArea(objArea.m_iOffset, Me.txtBookingDate.DateTimeValue)
                If objBookings.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                    If objBookings.m_arrBookings IsNot Nothing Then
                        For Each objItem2 As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec In objBookings.m_arrBookings
                            objBand = m_rstPlayLinkTimeSlots.GetSlot(objItem2.m_dtArriveTime)
                            If objBand IsNot Nothing Then
                                arrSlots = m_rstPlayLinkTimeSlots.GetSlots(objBand, objItem2.m_iPlayDurationMin)
                                bSkipNoAdmission = False
                                If m_objLoadFromHeader IsNot Nothing Then
                                    If m_objLoadFromHeader.m_lBookingRef = objItem2.m_lBookingRef Then
                                        bSkipNoAdmission = True
                                    End If
                                End If
                                If bSkipNoAdmission = False Then
                                    For Each arrS In arrSlots
                                        If arrBooked.ContainsKey(arrS.m_iBandNo) Then
                                            Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(arrS.m_iBandNo)
                                            objTotals.m_iUsed += objItem2.m_iTotalUnits
                                            objTotals.AddBooking(objItem2.m_lBookingRef)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If

                ' Start and end hours both zero mean the area has no booking window.
                Dim bUsePlus As Boolean = True
                If objArea.BookingStartHour = 0 And objArea.BookingEndHour = 0 Then
                    bUsePlus = False
                End If

                For Each objBand In m_rstPlayLinkTimeSlots.Slots

                    Dim bUseBand As Boolean
                    If bUsePlus Then
                        bUseBand = False
                        ' Minutes since midnight are compared: a window opening at 10:00 (600)
                        ' drops a band starting 09:45 (585) and keeps one starting 10:00.
                        If (objBand.m_dtStartTime.Hour * 60 + objBand.m_dtStartTime.Minute) >= (objArea.BookingStartHour * 60 + objArea.BookingStartMin) Then
                            ' An end hour of zero leaves the window open-ended; otherwise the band
                            ' must end by the end hour and minute, seconds 59, on the band's own
                            ' date. Example: with an end of 17:30, a band ending 17:30 is kept and
                            ' one ending 17:45 is dropped.
                            If (objArea.BookingEndHour > 0) Then
                                Dim dtEndBactor As New DateTime(objBand.m_dtEndTime.Year, objBand.m_dtEndTime.Month, objBand.m_dtEndTime.Day, objArea.BookingEndHour, objArea.BookingEndMin, 59)
                                If objBand.m_dtEndTime <= dtEndBactor Then
                                    bUseBand = True
                                End If
                            Else
                                bUseBand = True
                            End If
                        End If
                    Else
                        bUseBand = True
                    End If

                    ' Bands starting before now on the booking date are hidden; for a loaded
                    ' booking whose arrival has already passed, the cutoff moves back to that
                    ' arrival so its own band still shows.
                    Dim dtNow As Date = Date.Now
                    If m_dtArriveTime.Year > 1900 Then
                        If dtNow > m_dtArriveTime Then dtNow = m_dtArriveTime
                    End If

                    If bUseBand = True Then
                        Dim dtBandStartTime As Date = New Date(Me.txtBookingDate.DateTimeValue.Year, Me.txtBookingDate.DateTimeValue.Month, Me.txtBookingDate.DateTimeValue.Day, objBand.m_dtStartTime.Hour, objBand.m_dtStartTime.Minute, objBand.m_dtStartTime.Second)
                        If dtBandStartTime < dtNow Then
                            bUseBand = False
                        End If
                    End If

                    If bUseBand = True Then

                        Dim iAvailable As Integer = iMaxCapacity
                        Dim iBookings As Integer = 0
                        If arrBooked.ContainsKey(objBand.m_iBandNo) Then
                            Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(objBand.m_iBandNo)
                            iAvailable -= objTotals.m_iUsed
                            iBookings += objTotals.Bookings
                        End If

                        Dim bCapacityValid As Boolean = True
                        If iMaxCapacity > 0 Then
                            If iAvailable < m_iQty Then
                                bCapacityValid = False
                            End If
                        End If
                        If iMaxBookings > 0 Then
                            If iBookings >= iMaxBookings Then
                                bCapacityValid = False
                            End If
                        End If

                        Dim bCapacityInValid As Boolean = False

                        If bCapacityValid Then
                            arrSlots = m_rstPlayLinkTimeSlots.GetSlots(objBand, iBookingTime)
                            If iMaxBookings > 0 Then
                                For Each arrS In arrSlots
                                    If arrBooked.ContainsKey(arrS.m_iBandNo) Then
                                        Dim objTotals As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlotTotal = arrBooked(arrS.m_iBandNo)
                                        If objTotals.Bookings >= iMaxBookings Then
                                            bCapacityInValid = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' Rows are red when the start band itself is full by units or bookings,
                        ' light grey when it has room but a later band in this booking's span is
                        ' at the booking limit, and marked Available otherwise.
                        objItem = New CustomControl.RoundedListview.RoundedListViewItem
                        objItem.SetItem(1, 1, objBand.m_dtStartTime.Hour.ToString.PadLeft(2, "0"c) & ":" & objBand.m_dtStartTime.Minute.ToString.PadLeft(2, "0"c))
                        If bCapacityValid Then
                            If bCapacityInValid Then
                                objItem.SetItem(2, 1, CStr(iBookings) & " Bookings")
                                objItem.SetRowColour(1, Color.LightGray)
                                objItem.SetRowColour(2, Color.LightGray)
                            Else
                                objItem.SetItem(2, 1, "Available")
                            End If
                        Else
                            objItem.SetItem(2, 1, CStr(iBookings) & " Bookings")
                            objItem.SetRowColour(1, Color.Red)
                            objItem.SetRowColour(2, Color.Red)
                        End If
                        ' ItemData2 holds whether the start band passed; only such rows are
                        ' accepted below, so red rows cannot be chosen while grey ones can, and
                        ' OnSave's IsBookingTimeValid then decides on the whole span.
                        objItem.ItemData2 = bCapacityValid
                        objItem.ItemData = objBand

                        objFrm.AddItem(objItem)

                        If objSlot IsNot Nothing Then
                            If objSlot.m_iBandNo = objBand.m_iBandNo Then
                                objCurrentSlot = objItem
                            End If
                        End If
                    End If
                Next

                ' Preselects the band already in the time box when it is in the list.
                objFrm.SelectedListItem = objCurrentSlot
            End If

        End If

        objFrm.ShowDialog()

        If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
            objItem = objFrm.SelectedListItem
            ' A red row chosen with OK is ignored and the previous time stays.
            If objItem IsNot Nothing AndAlso cUtilities.ObjectToBool(objItem.ItemData2) Then
                Dim objSlot2 As EposDatabase.cPlayLinkTimeSlots.cPlayLinkSlot = objItem.ItemData
                Me.txtBookingTime.ItemData = objSlot2
                Me.txtBookingTime.Text = objSlot2.FormattedStartTime
            End If
        End If

        objFrm.Dispose()
        objFrm = Nothing
    End Sub

    Private Sub btnLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objService As New cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

        Dim objResults As SoapApis.Loyalty.AddressResult = objService.GetAddressFromPostCode(Me.txtPostCode.Text)

        If objResults IsNot Nothing Then
            Select Case objResults.m_szStatus
                Case "OK"
                    Dim objFrm As New frmEntry("Enter House Number", cMagCardConfig.eNumCardTypes.eLoyaltyCard, 4, False, False, String.Empty)
                    objFrm.ShowDialog()
                    Dim lHouseNumber As Long = 0
                    If objFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                        lHouseNumber = objFrm.LongValue
                    End If

                    objFrm.Dispose()
                    objFrm = Nothing

                    If lHouseNumber > 0 Then
                        Me.txtAddress1.Text = lHouseNumber.ToString & " " & objResults.m_arrAddress(0)
                    Else
                        Me.txtAddress1.Text = objResults.m_arrAddress(0)
                    End If
                    Me.txtAddress2.Text = objResults.m_arrAddress(1)
                    Me.txtAddress3.Text = objResults.m_arrAddress(2)
                    Me.txtAddress4.Text = objResults.m_arrAddress(3)
                Case "ZERO_RESULTS"
                    Dim objFrm As New frmMsgBox("Error", "No Results For PostCode: " & Me.txtPostCode.Text.ToUpper)
                    objFrm.initOK()
                    objFrm.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
                    objFrm.ShowDialog()
                    objFrm.Dispose()
            End Select
        Else
            If objService.LastException.Length > 0 Then
                Dim objFrm As New frmMsgBox("Error", objService.LastException)
                objFrm.initOK()
                objFrm.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
                objFrm.ShowDialog()
                objFrm.Dispose()
            End If
        End If

        objService.Dispose()
        objService = Nothing
    End Sub

    ''' <summary>
    ''' The lookup button runs DoLookup with error messages shown.
    ''' </summary>
    Private Sub btnLookup_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookup.Click
        DoLookup(True)
    End Sub
End Class
