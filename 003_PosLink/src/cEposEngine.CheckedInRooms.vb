' Lets the till operator pick a checked-in guest to charge, by asking whichever rooms system the
' site is set up for and listing the returned guests in a selection dialog.
' SelectFromCheckedInRooms switches on the site's rooms system. For each guest row it builds a
' cRoomTotals, keeps it in the list item's ItemData, and copies the chosen row into a new
' cEnterRoomResult. The other three methods fill a caller-supplied cEnterRoomResult by reference,
' either from a single-room lookup or from a guest array already fetched. All of them report
' failure through m_bError and m_szError rather than by throwing, and an empty m_szError beside
' m_bError marks a dialog that was not confirmed.
#Region "imports"

Imports PosLink.cParameters

#End Region

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Checked In Rooms"

    ''' <summary>
    ''' Seeds the result from objRoomSiteId, then runs exactly one branch chosen by the site
    ''' record's RoomsSystem. m_bSupported tells the caller whether that system has a checked-in
    ''' list here at all. On a confirmed selection, RoomNo, guest name, folio, booking reference and
    ''' opening balance come from the chosen row. On failure m_bError is set and m_szError holds the
    ''' message, or is empty when the operator backed out.
    ''' </summary>
    Public Function SelectFromCheckedInRooms(objRoomSiteId As cGetRoomSiteIdResult, objCurrentClerk As EposDatabase.cClerkRec, objThisEcr As EposDatabase.cECRRec) As cEnterRoomResult

        '//====================================================================================================

#Region "Variables"

        ' Created before the Select so that every branch, including the unsupported ones, returns
        ' a populated object rather than Nothing.
        Dim objRetValue As New cEnterRoomResult '//: We Always Need This To Error Out

        ' Reused for every row added to whichever list dialog a branch builds. Its ItemData
        ' carries the row's cRoomTotals.
        Dim objLvi As CustomControl.RoundedListview.RoundedListViewItem
        ' Holds one guest row while a list is being built. After the dialog it is reassigned to
        ' the selected item, cast back to cRoomTotals.
        Dim objRoomTotals As cRoomTotals

        ' Set once any row is actually added. This flag, not the array length, decides whether the
        ' dialog opens, because an array may hold only Nothing entries or rooms with no guests.
        Dim bGuestFound As Boolean

#End Region

#Region "Setup Default Values"

        bGuestFound = False

        '//: Setup Default Values
        objRetValue.SiteID = objRoomSiteId.SiteId
        objRetValue.AreaID = objRoomSiteId.AreaId
        ' String fields start empty so that unfilled fields read as empty strings rather than
        ' Nothing. Fields not reset here, such as m_bError and m_dOpeningBalance, keep whatever
        ' cEnterRoomResult gives them by default.
        objRetValue.m_szFolioID = String.Empty
        objRetValue.m_szBookingRef = String.Empty
        objRetValue.m_szError = String.Empty
        objRetValue.m_szGuestName = String.Empty
        objRetValue.m_szMsgBoxTitleText = String.Empty
        objRetValue.RoomNo = String.Empty

        ' The site detail record and offset pass through unchanged for the caller. This method
        ' does not read them back.
        objRetValue.m_objRoomSiteDetailsRec = objRoomSiteId.m_objRec
        objRetValue.m_lRoomsSiteIdOffset = objRoomSiteId.m_lRoomsSiteIdOffset

#End Region

        '//---------------------------------------------------------------------------------------------------------------------

        '//: Get the room system

        Select Case objRoomSiteId.m_objRec.RoomsSystem
            ' Web-service branch. It authenticates with company-wide credentials and licence
            ' details from the global options, not with the per-site user name and password that
            ' most other branches read from m_objRec.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemPrimaRoommate
#Region "PrimaRoomMate"

                objRetValue.m_bSupported = True

                Dim cGetCheckedInRoomsResult As SoapApis.RoomsReference.cGetCheckedInRoomsResult = Nothing
                Dim lSiteId As Integer

                ' The request takes the site id as an integer, so the text SiteId is converted
                ' first.
                lSiteId = StringToInt(objRoomSiteId.SiteId)

                Dim objRooms As New cPosLinkRoomRequests(objThisEcr, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

                ' A Nothing result means the call itself produced no answer, so the error text
                ' comes from the request object's LastException. A non-Nothing result with a
                ' non-success code carries its own m_szError.
                cGetCheckedInRoomsResult = objRooms.GetCheckedInRooms(lSiteId)

                If cGetCheckedInRoomsResult IsNot Nothing Then

                    If cGetCheckedInRoomsResult.m_eErrorCode = SoapApis.RoomsReference.eNumRoomStatus.eNumRoomSuccess Then

                        If cGetCheckedInRoomsResult.m_arrBookings IsNot Nothing Then

                            ' A missing or empty booking array falls through with no error flag
                            ' and no selection. The caller then receives a supported, non-error
                            ' result whose RoomNo is still empty.
                            If cGetCheckedInRoomsResult.m_arrBookings.Length > 0 Then
                                '//: here build flist and callback

                                Dim objListSelection As New frmListSelection
                                objListSelection.Title = EposDatabase.cUsrTxt.Txt("Select Room Booking")
                                objListSelection.ShowHeaders = True
                                objListSelection.ItemPadding(20)
                                objListSelection.AddCol(1, "RoomXXXXXXXXXX", "Room")
                                objListSelection.AddCol(2, "Guest NameXXXXXXXXX", "Guest Name")

                                ' Nothing entries are skipped, and every other booking gives
                                ' exactly one row. CStr turns the numeric room and booking numbers
                                ' into text. FolioID is never assigned in this branch, so a
                                ' selection returns whatever cRoomTotals holds by default.
                                For Each objRoomBookingInfo As SoapApis.RoomsReference.cRoomBookingInfo In cGetCheckedInRoomsResult.m_arrBookings

                                    If objRoomBookingInfo IsNot Nothing Then
                                        '//============================================================
                                        '// here we need to add the guest info to the flist and keep an obj in the tag.
                                        objRoomTotals = New cRoomTotals

                                        objRoomTotals.RoomNo = CStr(objRoomBookingInfo.m_lRoomNo)
                                        objRoomTotals.GuestName = objRoomBookingInfo.m_szGuestName

                                        objRoomTotals.BookingRef = CStr(objRoomBookingInfo.m_lBookingRef)
                                        objRoomTotals.OpeningBalance = CDbl(objRoomBookingInfo.m_dBalance)

                                        '//: Load up the folio data
                                        objLvi = New CustomControl.RoundedListview.RoundedListViewItem
                                        ' Each row carries its own cRoomTotals in ItemData. After
                                        ' OK the selected item is cast back to cRoomTotals and
                                        ' copied field by field into the result.
                                        objLvi.ItemData = objRoomTotals
                                        objLvi.SetItem(1, 1, objRoomTotals.RoomNo)
                                        objLvi.SetItem(2, 1, objRoomTotals.GuestName)
                                        objListSelection.AddItem(objLvi)

                                        bGuestFound = True

                                    End If

                                Next

                                ' Opens the dialog only when at least one row was added. Otherwise
                                ' the No Guests Found text is returned without showing anything.
                                If bGuestFound = True Then

                                    ' Modal over m_ObjBaseForm, so execution waits here until the
                                    ' operator confirms or closes the list.
                                    objListSelection.ShowDialog(m_ObjBaseForm)

                                    If objListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                        ' CType throws if SelectedItem holds anything other than a
                                        ' cRoomTotals. An OK with no selection returns Nothing and
                                        ' is treated as a cancel, but without setting m_bError.
                                        objRoomTotals = CType(objListSelection.SelectedItem, cRoomTotals)
                                        If objRoomTotals IsNot Nothing Then
                                            objRetValue.RoomNo = objRoomTotals.RoomNo
                                            objRetValue.m_szGuestName = objRoomTotals.GuestName
                                            objRetValue.m_szFolioID = objRoomTotals.FolioID
                                            objRetValue.m_szBookingRef = objRoomTotals.BookingRef
                                            objRetValue.m_dOpeningBalance = objRoomTotals.OpeningBalance
                                        Else
                                            objRetValue.m_bUserCanceled = True
                                        End If
                                    Else
                                        ' Any dialog result other than OK sets m_bError with an
                                        ' empty m_szError plus m_bUserCanceled. This lets the
                                        ' caller tell a cancel apart from a real failure, which
                                        ' always carries text.
                                        objRetValue.m_bError = True
                                        objRetValue.m_szError = String.Empty
                                        objRetValue.m_bUserCanceled = True
                                    End If
                                Else
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                                End If

                                ' Disposed only inside this block, after the selection has already
                                ' been copied into objRetValue.
                                objListSelection.Dispose()
                                objListSelection = Nothing
                            End If

                        End If

                    Else
                        '//: Something Went Wrong
                        objRetValue.m_bError = True
                        ' The service answered but reported a non-success status. Its own error
                        ' text is passed on unchanged.
                        objRetValue.m_szError = cGetCheckedInRoomsResult.m_szError
                    End If

                Else
                    '//: Something Went Wrong
                    objRetValue.m_bError = True
                    objRetValue.m_szError = objRooms.LastException
                End If

                ' Reached on every outcome of this branch, so the request object is released
                ' whether the lookup succeeded, failed or was cancelled.
                objRooms.Dispose()
                objRooms = Nothing

#End Region
            ' Second branch. It builds its client from the site record's own user name, password,
            ' URL, time-out and site id. It passes an empty string to GetRoomInfo rather than a
            ' room number.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemHighLevelSoftware
#Region "HighLevel"

                objRetValue.m_bSupported = True

                Dim objHl As cHighLevelSoftware.cGetRoomInfoResult = Nothing

                Dim oHighLevel As New cHighLevelSoftware(objThisEcr, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objRoomSiteId.m_objRec.UserName, objRoomSiteId.m_objRec.Password, objRoomSiteId.m_objRec.URL, objRoomSiteId.SiteId, objRoomSiteId.m_objRec.TimeOut, mainModule.gblOptions.szVersionString)

                objHl = oHighLevel.GetRoomInfo(String.Empty)

                If objHl IsNot Nothing Then

                    ' Unlike the first branch, success here is judged by the result's own m_bError
                    ' flag rather than by a status code.
                    If objHl.m_bError = False Then

                        If objHl.m_arrBookings IsNot Nothing Then

                            If objHl.m_arrBookings.Length > 0 Then

                                Dim oListSelection As New frmListSelection
                                oListSelection.Title = EposDatabase.cUsrTxt.Txt("Select Room Booking")
                                oListSelection.ShowHeaders = True
                                oListSelection.ItemPadding(20)
                                oListSelection.AddCol(1, "RoomXXXXXXXXXX", "Room")
                                oListSelection.AddCol(2, "Guest NameXXXXXXXXX", "Guest Name")
                                oListSelection.AddCol(3, "000.000", "Balance")

                                ' Rows are produced per folio, not per booking. A booking with two
                                ' folios gives two rows sharing the room number, and a booking
                                ' whose m_arrFolio is Nothing gives none. Only RoomNo, GuestName
                                ' and OpeningBalance are filled, so BookingRef and FolioID come
                                ' back at cRoomTotals defaults.
                                For Each obj As cHighLevelSoftware.cBookingInfo In objHl.m_arrBookings

                                    If obj IsNot Nothing Then

                                        If obj.m_arrFolio IsNot Nothing Then

                                            For Each fol As cHighLevelSoftware.cBookingInfo.cFolioInfo In obj.m_arrFolio
                                                objRoomTotals = New cRoomTotals

                                                objRoomTotals.RoomNo = obj.m_szRoomNo
                                                objRoomTotals.GuestName = fol.m_szGuestName
                                                objRoomTotals.OpeningBalance = fol.m_dBalance

                                                '//: Load up the folio data
                                                objLvi = New CustomControl.RoundedListview.RoundedListViewItem
                                                objLvi.ItemData = objRoomTotals
                                                objLvi.SetItem(1, 1, objRoomTotals.RoomNo)
                                                objLvi.SetItem(2, 1, objRoomTotals.GuestName)
                                                ' The balance column text is formatted by FormatVal
                                                ' straight from the folio value. OpeningBalance
                                                ' keeps the same number unformatted for the result.
                                                objLvi.SetItem(3, 1, FormatVal(fol.m_dBalance))
                                                oListSelection.AddItem(objLvi)

                                                bGuestFound = True

                                            Next

                                        End If

                                    End If

                                Next

                                If bGuestFound = True Then

                                    oListSelection.ShowDialog(m_ObjBaseForm)

                                    If oListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                        objRoomTotals = CType(oListSelection.SelectedItem, cRoomTotals)
                                        If objRoomTotals IsNot Nothing Then
                                            objRetValue.RoomNo = objRoomTotals.RoomNo
                                            objRetValue.m_szGuestName = objRoomTotals.GuestName
                                            objRetValue.m_szFolioID = objRoomTotals.FolioID
                                            objRetValue.m_szBookingRef = objRoomTotals.BookingRef
                                            objRetValue.m_dOpeningBalance = objRoomTotals.OpeningBalance
                                        Else
                                            objRetValue.m_bUserCanceled = True
                                        End If
                                    Else
                                        objRetValue.m_bError = True
                                        objRetValue.m_szError = String.Empty
                                        objRetValue.m_bUserCanceled = True
                                    End If
                                Else
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                                End If

                                oListSelection.Dispose()
                                oListSelection = Nothing
                            End If

                        End If

                    Else
                        '//: Something Went Wrong
                        objRetValue.m_bError = True
                        ' The client returned a result flagged as failed. Its m_szError becomes
                        ' the message shown to the caller.
                        objRetValue.m_szError = objHl.m_szError
                    End If

                Else
                    '//: Something Went Wrong
                    objRetValue.m_bError = True
                    ' No result object came back, so the client's LastException is the only error
                    ' text available.
                    objRetValue.m_szError = oHighLevel.LastException
                End If

                oHighLevel.Dispose()
                oHighLevel = Nothing

#End Region
            ' Third branch. A successful Logon must come before GetRoomAccounts. If Logon reports
            ' an error, no account request is made and the result carries Logon Failed.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemWelcomeSystems
#Region "WelcomeSystems"

                objRetValue.m_bSupported = True

                ' objRetValue.SiteID is read here, so the seeding above must run before this
                ' constructor. The two global flags and the site record's credentials are handed
                ' to the client at construction.
                Dim ows As New cWelcomeSystemsRooms(objThisEcr, mainModule.gblOptions.szAppPath, objRoomSiteId.m_objRec.URL, objRoomSiteId.m_objRec.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eIngenicoRoomsCorrectPnrDatatype), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eRoomsConvertAccentsToCaps), objRoomSiteId.m_objRec.UserName, objRoomSiteId.m_objRec.Password, objRetValue.SiteID, EposDatabase.cGlobalOptions.GetOption.LocationCode)

                Dim objLogonRet As cWelcomeSystemsRooms.cLogonResult

                objLogonRet = ows.Logon
                If objLogonRet.m_bError = False Then

                    Dim objGuestInfo As cWelcomeSystemsRooms.cGetRoomAccountsResult
                    objGuestInfo = ows.GetRoomAccounts(String.Empty, -1)

                    ' Unlike the first two branches, a Nothing array here is an explicit No Guests
                    ' Found error rather than a silent empty result. An empty array gives the same
                    ' error further down.
                    If objGuestInfo.m_bError Then
                        objRetValue.m_bError = True
                        objRetValue.m_szError = objGuestInfo.m_szError
                    Else
                        If objGuestInfo.m_arrRoomInfo Is Nothing Then
                            objRetValue.m_bError = True
                            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                        Else
                            If objGuestInfo.m_arrRoomInfo.Length > 0 Then
                                '//============================================================
                                Dim oListSelection As New frmListSelection
                                oListSelection.Title = EposDatabase.cUsrTxt.Txt("Select Room Booking")
                                oListSelection.ShowHeaders = True
                                oListSelection.ItemPadding(20)
                                oListSelection.AddCol(1, "RoomXXXXXXXXXX", "Room")
                                oListSelection.AddCol(2, "Guest NameXXXXXXXXX", "Guest Name")
                                ' Only this list right-aligns its balance column, by passing
                                ' StringAlignment.Far.
                                oListSelection.AddCol(3, "XXXXX..XXX", "Balance", StringAlignment.Far)

                                ' Each room adds one row per guest, and a room with a Nothing or
                                ' empty guest list adds none. All guests of a room share that
                                ' room's folio and balance. For example, a room with two guests
                                ' and balance 120.5 yields two rows that both return
                                ' OpeningBalance 120.5 and the same FolioID.
                                For Each objRoomInfo As cWelcomeSystemsRooms.cRoomInfo In objGuestInfo.m_arrRoomInfo

                                    If objRoomInfo.m_arrGuests IsNot Nothing AndAlso objRoomInfo.m_arrGuests.Length > 0 Then

                                        '//============================================================
                                        '// here we need to add the guest info to the flist and keep an obj in the tag.
                                        For Each objGuest As cWelcomeSystemsRooms.cGuestInfo In objRoomInfo.m_arrGuests

                                            objRoomTotals = New cRoomTotals

                                            objRoomTotals.FolioID = objRoomInfo.m_szFolio
                                            objRoomTotals.RoomNo = objRoomInfo.m_szRoomNo
                                            ' Rows from this branch return an empty BookingRef and
                                            ' use the room-level m_szFolio as FolioID.
                                            objRoomTotals.BookingRef = String.Empty
                                            objRoomTotals.GuestName = objGuest.m_szName
                                            objRoomTotals.OpeningBalance = CDbl(objRoomInfo.m_dBalance)

                                            '//: Load up the folio data
                                            objLvi = New CustomControl.RoundedListview.RoundedListViewItem
                                            objLvi.ItemData = objRoomTotals
                                            objLvi.SetItem(1, 1, objRoomTotals.RoomNo)
                                            objLvi.SetItem(2, 1, objRoomTotals.GuestName)
                                            objLvi.SetItem(3, 1, EposDatabase.cUtilities.FormatNumber(objRoomTotals.OpeningBalance, 2))
                                            oListSelection.AddItem(objLvi)

                                            bGuestFound = True

                                        Next

                                    End If

                                Next

                                If bGuestFound = True Then
                                    ' Called only in this branch, after the rows are added and
                                    ' before the dialog is shown.
                                    oListSelection.SizeToCols(2)
                                    oListSelection.ShowDialog(m_ObjBaseForm)

                                    If oListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                        objRoomTotals = CType(oListSelection.SelectedItem, cRoomTotals)
                                        If objRoomTotals IsNot Nothing Then
                                            objRetValue.RoomNo = objRoomTotals.RoomNo
                                            objRetValue.m_szGuestName = objRoomTotals.GuestName
                                            objRetValue.m_szFolioID = objRoomTotals.FolioID
                                            objRetValue.m_szBookingRef = objRoomTotals.BookingRef
                                            objRetValue.m_dOpeningBalance = objRoomTotals.OpeningBalance
                                        Else
                                            objRetValue.m_bUserCanceled = True
                                        End If
                                    Else
                                        objRetValue.m_bError = True
                                        objRetValue.m_szError = String.Empty
                                        objRetValue.m_bUserCanceled = True
                                    End If
                                Else
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                                End If

                                oListSelection.Dispose()
                                oListSelection = Nothing
                            Else
                                ' The room array exists but has no entries, which is reported the
                                ' same way as a Nothing array.
                                objRetValue.m_bError = True
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                            End If
                        End If
                    End If

                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Logon Failed")
                End If

                ' Reached after every outcome of this branch, including a failed logon, so the
                ' client is always released here.
                ows.Dispose()
                ows = Nothing

#End Region
            ' Fourth branch runs a small stage loop: logon, then the guest-name dialog, then
            ' log-off. It advances one stage each time a step leaves objGuestInfo.ExceptionCode at
            ' 0. Every Exit Do in the loop is preceded by a log-off call.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemRezlynx
#Region "RezLynx"

                objRetValue.m_bSupported = True

                Dim ows As cRezlynx
                Dim objGuestInfo As cRezlynxSoapRequests.cResponse

                Dim sSessionId As String
                Dim eCommsStage As EngineEnums.eRoomsCommsStageGetNames

                ' The same sSessionId variable is passed to login, to frmGuestListSelection and to
                ' log-off.
                sSessionId = New String(CType(String.Empty, Char()))
                ' A fresh response object exists so the loop condition has an ExceptionCode to
                ' test before the first login call.
                objGuestInfo = New cRezlynxSoapRequests.cResponse
                ows = New cRezlynx(objThisEcr, mainModule.gblOptions.szAppPath, objRoomSiteId.m_objRec.URL, objRoomSiteId.m_objRec.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eIngenicoRoomsCorrectPnrDatatype), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eRoomsConvertAccentsToCaps))

                eCommsStage = EngineEnums.eRoomsCommsStageGetNames.eLogon
                ' Normal run, traced: logon returns code 0, so the stage becomes eGetnames. An OK
                ' with a selection leaves objGuestInfo untouched at code 0, so the stage becomes
                ' eLogoff, which logs off and leaves the loop.
                Do Until objGuestInfo.ExceptionCode <> 0
                    Select Case eCommsStage
                        Case EngineEnums.eRoomsCommsStageGetNames.eLogon
                            objGuestInfo = RezLynxLogin(ows, objRoomSiteId.SiteId, objRoomSiteId.AreaId, objRoomSiteId.m_objRec.UserName, objRoomSiteId.m_objRec.Password, sSessionId)
                        Case EngineEnums.eRoomsCommsStageGetNames.eGetnames
                            '// Show List
                            Dim frmListOfNames As New frmGuestListSelection(ows, sSessionId)

                            ' The form is given the client and session rather than a prepared
                            ' list. This method only reads back its SelectedItem.
                            frmListOfNames.ShowDialog(m_ObjBaseForm)
                            If frmListOfNames.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                '//: Transfer The Selection
                                objRoomTotals = CType(frmListOfNames.SelectedItem, cRoomTotals)
                                If Not objRoomTotals Is Nothing Then
                                    objRetValue.RoomNo = objRoomTotals.RoomNo
                                    objRetValue.m_szGuestName = objRoomTotals.GuestName
                                    objRetValue.m_szFolioID = objRoomTotals.FolioID
                                    objRetValue.m_szBookingRef = objRoomTotals.BookingRef
                                    objRetValue.m_dOpeningBalance = objRoomTotals.OpeningBalance
                                Else
                                    objRetValue.m_bUserCanceled = True
                                End If
                            Else
                                ' A nonzero ExceptionCode marks the response as failed. Because
                                ' m_bError is also set just below, the check after the Select
                                ' takes the log-off-and-exit path.
                                objGuestInfo.ExceptionCode = 9999
                                objGuestInfo.ExceptionDescription = String.Empty

                                '//: Remove From The List
                                objRetValue.m_bError = True
                                objRetValue.m_szError = String.Empty
                                objRetValue.m_bUserCanceled = True
                            End If
                            frmListOfNames.Dispose()
                            frmListOfNames = Nothing
                        ' Reached only by advancing from eGetnames. The log-off response replaces
                        ' objGuestInfo but is not examined.
                        Case EngineEnums.eRoomsCommsStageGetNames.eLogoff
                            objGuestInfo = RezLynxLogOff(sSessionId, ows)
                            Exit Do
                    End Select
                    If objRetValue.m_bError = False Then
                        If objGuestInfo Is Nothing Then
                            Continue Do
                        ElseIf objGuestInfo.ExceptionCode = 0 Then
                            ' Moves on by adding 1 to the enum value. The stages must therefore
                            ' stay declared as logon, get-names, log-off with consecutive values.
                            eCommsStage = CType(eCommsStage + 1, EngineEnums.eRoomsCommsStageGetNames)
                            Continue Do
                        Else
                            ' A step returned a nonzero code while no error was yet recorded, for
                            ' example a failed logon. Its ExceptionDescription becomes m_szError
                            ' before logging off.
                            objRetValue.m_bError = True
                            If Not objGuestInfo Is Nothing Then
                                objRetValue.m_szError = objGuestInfo.ExceptionDescription
                            Else
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Unknown Error")
                            End If
                            objGuestInfo = RezLynxLogOff(sSessionId, ows)
                            Exit Do
                        End If
                    Else
                        ' An error was already recorded, such as a cancelled name list. The loop
                        ' logs off without overwriting m_szError.
                        objGuestInfo = RezLynxLogOff(sSessionId, ows)
                        Exit Do
                    End If

                Loop

                '//: Clean Up
                ows.Dispose()
                ows = Nothing


#End Region
            ' This system and the next report m_bSupported False with no error set. The caller
            ' must check that flag before treating the empty result as a selection.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemiCare
#Region "iCare"
                objRetValue.m_bSupported = False
#End Region
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemnWay
#Region "nWay"
                objRetValue.m_bSupported = False
#End Region
            ' Sixth branch. It calls getRoomGuests with two empty strings and separates its
            ' failures. A Nothing response gives No Response, a flagged result passes on its
            ' m_szError, and a Nothing or empty record array gives No Guests Found.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsSystemMews
#Region "Mews"

                objRetValue.m_bSupported = True
                Dim cMews As New cMewsRequests(objThisEcr, mainModule.gblOptions.szAppPath, objRoomSiteId.m_objRec.URL, objRoomSiteId.m_objRec.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eIngenicoRoomsCorrectPnrDatatype), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eRoomsConvertAccentsToCaps), objRoomSiteId.m_objRec.UserName, objRoomSiteId.m_objRec.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, mainModule.gblOptions.szVersionString)

                Dim cGuests As cMewsRequests.cGetRoomGuestsResult
                cGuests = cMews.getRoomGuests(String.Empty, String.Empty)


                If Not cGuests Is Nothing Then
                    If cGuests.m_bError = False Then
                        If Not cGuests.m_arrRecords Is Nothing Then
                            If cGuests.m_arrRecords.Length > 0 Then
                                '//============================================================
                                Dim oListSelection As New frmListSelection
                                oListSelection.Title = EposDatabase.cUsrTxt.Txt("Select Room Booking")
                                oListSelection.ShowHeaders = True
                                oListSelection.ItemPadding(20)
                                oListSelection.AddCol(1, "RoomXXXXXXXXXX", "Room")
                                oListSelection.AddCol(2, "Guest NameXXXXXXXXX", "Guest Name")

                                ' Each non-Nothing record becomes one row. The loop sets
                                ' bGuestFound, which is checked before the dialog opens.
                                For Each objGuest As cMewsRequests.cCustomersRec In cGuests.m_arrRecords

                                    If Not objGuest Is Nothing Then
                                        '//============================================================
                                        '// here we need to add the guest info to the flist and keep an obj in the tag.
                                        objRoomTotals = New cRoomTotals

                                        objRoomTotals.RoomNo = objGuest.m_szRoomNumber
                                        objRoomTotals.GuestName = objGuest.GuestName

                                        ' BookingRef and FolioID come from the record's nested
                                        ' reservation object, as its m_szId and m_szCustomerID.
                                        objRoomTotals.BookingRef = objGuest.m_objReservation.m_szId
                                        objRoomTotals.FolioID = objGuest.m_objReservation.m_szCustomerID
                                        objRoomTotals.OpeningBalance = 0 ' will be set in book in


                                        '//: Load up the folio data
                                        objLvi = New CustomControl.RoundedListview.RoundedListViewItem
                                        objLvi.ItemData = objRoomTotals
                                        objLvi.SetItem(1, 1, objRoomTotals.RoomNo)
                                        objLvi.SetItem(2, 1, objRoomTotals.GuestName)
                                        oListSelection.AddItem(objLvi)

                                        bGuestFound = True

                                    End If

                                Next

                                If bGuestFound = True Then

                                    oListSelection.ShowDialog(m_ObjBaseForm)

                                    If oListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                        objRoomTotals = CType(oListSelection.SelectedItem, cRoomTotals)
                                        If objRoomTotals IsNot Nothing Then
                                            objRetValue.RoomNo = objRoomTotals.RoomNo
                                            objRetValue.m_szGuestName = objRoomTotals.GuestName
                                            objRetValue.m_szFolioID = objRoomTotals.FolioID
                                            objRetValue.m_szBookingRef = objRoomTotals.BookingRef
                                            objRetValue.m_dOpeningBalance = objRoomTotals.OpeningBalance
                                        Else
                                            objRetValue.m_bUserCanceled = True
                                        End If
                                    Else
                                        objRetValue.m_bError = True
                                        objRetValue.m_szError = String.Empty
                                        objRetValue.m_bUserCanceled = True
                                    End If
                                Else
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")

                                End If

                                ' Disposed after the selection has been copied out. The request
                                ' object of this branch is not disposed here.
                                oListSelection.Dispose()
                                oListSelection = Nothing

                            Else
                                objRetValue.m_bError = True
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                        End If
                    Else
                        objRetValue.m_bError = True
                        objRetValue.m_szError = cGuests.m_szError
                    End If

                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Response")
                End If

#End Region
            ' Any rooms system value not matched above returns m_bSupported False and no error.
            Case Else
#Region "Unknown"
                objRetValue.m_bSupported = False
#End Region
        End Select

        ' Single exit point. Each branch only sets fields on objRetValue and falls through to
        ' here.
        Return objRetValue

    End Function

    ''' <summary>
    ''' Looks up one room through the web-service client, using the SiteID and RoomNo already stored
    ''' in objRetValue. Each booking is listed in frmSelectGuest, and the chosen guest's name,
    ''' booking reference and opening balance are written back into objRetValue by reference.
    ''' Failures set m_bError. The text comes from the service, or from LastException when no result
    ''' came back, or is empty when the dialog was not confirmed.
    ''' </summary>
    Private Sub GetStockNetRoom(ByRef objRetValue As cEnterRoomResult, szRoomNo As String)

        '//====================================================================================================

        '//: Get the opening balance and guest name

        Dim objGuestList As New frmSelectGuest(objRetValue.RoomNo, True, False, False)
        Dim bGuestFound As Boolean = False

        ' Built from the global ECR and company-wide credentials rather than a per-site record, as
        ' in the first branch of SelectFromCheckedInRooms.
        Dim cRoomRequest = New cPosLinkRoomRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

        Dim lSiteId As Integer
        Dim lRoomNo As Integer
        Dim cGetRoomInfoResult As SoapApis.RoomsReference.cGetRoomInfoResult = Nothing

        ' Both ids are read from objRetValue, so the caller must set SiteID and RoomNo before
        ' calling.
        lSiteId = StringToInt(objRetValue.SiteID)
        lRoomNo = StringToInt(objRetValue.RoomNo)
        cGetRoomInfoResult = cRoomRequest.GetRoomInfo(lSiteId, lRoomNo)

        If cGetRoomInfoResult IsNot Nothing Then

            Dim oRoomBookingInfo As SoapApis.RoomsReference.cRoomBookingInfo

            If cGetRoomInfoResult.m_eErrorCode = SoapApis.RoomsReference.eNumRoomStatus.eNumRoomSuccess Then

                ' Each booking becomes one guest entry, and the booking object itself is passed to
                ' AddGuest. After OK, ItemData1 is cast back to cRoomBookingInfo to read the
                ' booking reference and balance.
                For Each oRoomBookingInfo In cGetRoomInfoResult.m_arrBookings
                    objGuestList.AddGuest(CStr(oRoomBookingInfo.m_lRoomNo), oRoomBookingInfo.m_szGuestName, oRoomBookingInfo, Nothing, CDbl(oRoomBookingInfo.m_dBalance), 0.0)
                    bGuestFound = True
                Next

            Else
                '//: Something Went Wrong
                objRetValue.m_bError = True
                objRetValue.m_szError = cGetRoomInfoResult.m_szError
            End If

            ' Also skips the dialog if m_bError was already True on entry, because objRetValue
            ' arrives from the caller and is not reset here.
            If objRetValue.m_bError = False Then

                If bGuestFound = True Then

                    objGuestList.ShowDialog(m_ObjBaseForm)

                    ' A dialog that is not confirmed sets m_bError with an empty message. Unlike
                    ' SelectFromCheckedInRooms, it does not set m_bUserCanceled.
                    If objGuestList.DialogResult = System.Windows.Forms.DialogResult.OK Then

                        oRoomBookingInfo = CType(objGuestList.ItemData1, SoapApis.RoomsReference.cRoomBookingInfo)
                        If Not oRoomBookingInfo Is Nothing Then
                            ' GuestName comes from the dialog, while booking reference and balance
                            ' come from the selected booking object. RoomNo stays as passed in.
                            objRetValue.m_szGuestName = objGuestList.GuestName
                            objRetValue.m_szBookingRef = CStr(oRoomBookingInfo.m_lBookingRef)
                            objRetValue.m_dOpeningBalance = CDbl(oRoomBookingInfo.m_dBalance)
                        End If
                    Else
                        '//: Remove From The List
                        objRetValue.m_bError = True
                        objRetValue.m_szError = String.Empty
                    End If
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                End If
            End If

        Else
            '//: Something Went Wrong
            objRetValue.m_bError = True
            objRetValue.m_szError = cRoomRequest.LastException
        End If

        ' The guest form is created before the lookup and disposed on every path, even when it was
        ' never shown.
        objGuestList.Dispose()
        objGuestList = Nothing

        cRoomRequest.Dispose()
        cRoomRequest = Nothing

    End Sub

    ''' <summary>
    ''' Follows the same flow as the previous method against a second single-room service,
    ''' configured from objRoomsInterface's URL, time-out and credentials. The lookup yields at most
    ''' one guest, which still goes through frmSelectGuest for confirmation. On confirmation only
    ''' the guest name and opening balance are written, so booking reference and folio keep their
    ''' earlier values.
    ''' </summary>
    Private Sub GetTelvoLioRoom(ByRef objRetValue As cEnterRoomResult, szRoomNo As String, objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)

        '//====================================================================================================

        '//: Get the opening balance and guest name
        Dim objGuestList As New frmSelectGuest(objRetValue.RoomNo, True, False, False)
        Dim bGuestFound As Boolean = False

        Dim lochsAndGlen As New cTelvoLioRooms(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut,
                                                    EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objRoomsInterface.UserName,
                                                    objRoomsInterface.Password, mainModule.gblOptions.objProxyDetails)

        Dim rmInfo As SoapApis.TelvoLio.RoomInfo = Nothing
        Dim lSiteId As Integer = StringToInt(objRetValue.SiteID)
        Dim lRoomNo As Integer = StringToInt(objRetValue.RoomNo)

        ' Arguments go room first, then site, which is the reverse of the lookup in the previous
        ' method.
        rmInfo = lochsAndGlen.GetRoomInfo(lRoomNo, lSiteId)

        If Not rmInfo Is Nothing Then
            ' errorCode 0 means success. One guest entry is added, labelled with lRoomNo as text
            ' and carrying the room info object itself.
            If rmInfo.errorCode = 0 Then
                objGuestList.AddGuest(CStr(lRoomNo), rmInfo.guestName, rmInfo, Nothing, CDbl(rmInfo.balance), 0.0)
                bGuestFound = True
            Else
                '//: Something Went Wrong
                objRetValue.m_bError = True
                objRetValue.m_szError = rmInfo.errorDescription
            End If

            If objRetValue.m_bError = False Then

                If bGuestFound = True Then
                    objGuestList.ShowDialog(m_ObjBaseForm)
                    If objGuestList.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        ' The room info object passed to AddGuest is read back through ItemData1
                        ' to take its balance.
                        rmInfo = CType(objGuestList.ItemData1, SoapApis.TelvoLio.RoomInfo)
                        If Not rmInfo Is Nothing Then
                            objRetValue.m_szGuestName = objGuestList.GuestName
                            objRetValue.m_dOpeningBalance = CDbl(rmInfo.balance)
                        End If
                    Else
                        '//: Remove From The List
                        objRetValue.m_bError = True
                        objRetValue.m_szError = String.Empty
                    End If
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                End If
            End If

        Else
            '//: Something Went Wrong
            objRetValue.m_bError = True
            ' No room info came back, so LastException on the client supplies the error text.
            objRetValue.m_szError = lochsAndGlen.LastException
        End If

        objGuestList.Dispose()
        objGuestList = Nothing

        lochsAndGlen.Dispose()
        lochsAndGlen = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Shows guests already returned by an external device room query. It copies the chosen guest's
    ''' identifiers, credit limit and the original query parameters into objRetValue. When
    ''' arrGuestInfo is Nothing or empty it does nothing at all, leaving objRetValue untouched and
    ''' setting no error.
    ''' </summary>
    Private Sub ShowExternalDeviceGuestList(szRoomNo As String, arrGuestInfo() As EposDatabase.cExternalDeviceRoomComms.cRoomResult.cRoomGuest,
                                            ByRef objRetValue As cEnterRoomResult, iRequestType As Integer, szInquiryInformation As String,
                                            iMaximumReturnedMatches As Integer, objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)

        '//======================================================================================================================

        If Not arrGuestInfo Is Nothing AndAlso arrGuestInfo.Length > 0 Then
            '//============================================================

            '//: Get the opening balance and guest name
            Dim objGuestList As frmSelectGuest
            Dim objGuestInfo As EposDatabase.cExternalDeviceRoomComms.cRoomResult.cRoomGuest

            ' A room number of the literal "*" lists each guest under their own RoomNo and opens
            ' the form with different flags. Otherwise every row shows szRoomNo. Both loops pass 0
            ' and the guest's m_dCreditLimit as the last two AddGuest arguments.
            If objRetValue.RoomNo = "*" Then
                objGuestList = New frmSelectGuest(objRetValue.RoomNo, False, True, True)

                For Each objGuestInfo In arrGuestInfo
                    objGuestList.AddGuest(objGuestInfo.RoomNo, objGuestInfo.GuestName, objGuestInfo, Nothing, 0, objGuestInfo.m_dCreditLimit)
                Next
            Else
                objGuestList = New frmSelectGuest(objRetValue.RoomNo, False, False, True)
                For Each objGuestInfo In arrGuestInfo
                    objGuestList.AddGuest(szRoomNo, objGuestInfo.GuestName, objGuestInfo, Nothing, 0, objGuestInfo.m_dCreditLimit)
                Next
            End If

            objGuestList.ShowDialog(m_ObjBaseForm)

            If objGuestList.DialogResult = System.Windows.Forms.DialogResult.OK Then

                ' The guest object given to AddGuest comes back through ItemData1. An OK with no
                ' item data leaves objRetValue unchanged and sets no error.
                objGuestInfo = CType(objGuestList.ItemData1, EposDatabase.cExternalDeviceRoomComms.cRoomResult.cRoomGuest)
                If Not objGuestInfo Is Nothing Then
                    ' A guest flagged m_bNoPost can still be selected, but is refused with a fixed
                    ' message that does not go through cUsrTxt. None of that guest's details are
                    ' copied.
                    If objGuestInfo.m_bNoPost Then
                        objRetValue.m_bError = True
                        objRetValue.m_szError = "Posting Not Allowed For This Guest"
                    Else
                        objRetValue.m_szGuestName = objGuestInfo.GuestName
                        objRetValue.m_iPersonID = objGuestInfo.m_iGuestNo
                        objRetValue.m_dCreditLimit = objGuestInfo.m_dCreditLimit
                        objRetValue.m_lReservationID = objGuestInfo.m_lReservationID
                        objRetValue.m_lHotelID = objGuestInfo.m_lHotelID
                        objRetValue.m_iProfileID = objGuestInfo.m_iProfileID
                        objRetValue.m_szSurname = objGuestInfo.m_szSurname

                        ' The request type, inquiry text and maximum match count are copied into
                        ' the result alongside the chosen guest.
                        objRetValue.m_iRequestType = iRequestType
                        objRetValue.m_szInquiryInformation = szInquiryInformation
                        objRetValue.m_iMaximumReturnedMatches = iMaximumReturnedMatches

                        ' This branch is only reached when m_bNoPost is False, so the value copied
                        ' here is False.
                        objRetValue.m_bNoPostingAlllowed = objGuestInfo.m_bNoPost
                        ' Only the universal external device system replaces RoomNo with the
                        ' guest's own room, which is the only way a "*" request ends with a real
                        ' room number. Other systems keep the room number passed in.
                        If objRoomsInterface.RoomsSystem = EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eExternalDeviceUniversal Then
                            objRetValue.RoomNo = objGuestInfo.RoomNo
                        End If
                    End If

                End If
            Else
                ' A dialog that is not confirmed sets m_bError with an empty message and no
                ' m_bUserCanceled flag, like the two single-room methods above.
                objRetValue.m_bError = True
                objRetValue.m_szError = String.Empty
            End If

            ' Disposed only inside the non-empty branch, since the form is created there.
            objGuestList.Dispose()
            objGuestList = Nothing

        End If

    End Sub


End Class
