' Finds the guest for a room charge. EnterRoom picks a rooms site from the enabled site records
' that InitSiteIds keeps. It then gets and formats a room number and dispatches on the site's
' rooms system to one lookup sub. Each sub fills the cEnterRoomResult passed ByRef, setting
' m_bError and m_szError on failure. When guests come back it shows frmSelectGuest modally over
' m_ObjBaseForm and copies the chosen guest's details into the result. m_bError with an empty
' m_szError marks a cancelled pick. GetFidelioRoom and GetWelcomeSystemsRoom hand some comms modes
' on to GetExternalDeviceRoom.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposDatabase.Constants
Imports EposComms
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Do external device guest ID
    ''' </summary>
    ''' <param name="objRetValue">     </param>
    ''' <param name="objRoomsInterface"></param>
    ''' <remarks></remarks>
    Private Sub GetExternalDeviceRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                                      ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec, _
                                      ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                      ByVal dValueToPost As Decimal, _
                                      ByVal objThisEcr As EposDatabase.cECRRec, _
                                      ByVal szPaymentMethod As String, _
                                      ByVal iRequestType As Integer, _
                                      ByVal szInquiryInformation As String, _
                                      ByVal iMaximumReturnedMatches As Integer)
        ' Sends one room enquiry, either over TCP to another terminal or through device comms
        ' opened on this terminal, and passes the returned guests on to
        ' ShowExternalDeviceGuestList. With an empty room number nothing is sent and only m_bError
        ' is set, with no message text of its own.
        If objRetValue.RoomNo.Length > 0 Then
            ' External devices don't need Site ID/Name
            Dim objForwarded As EposDatabase.cECRRec = Nothing
            Dim objFile As New EposDatabase.cIRCFile
            Dim objMediaRec As EposDatabase.cMediaRec
            ' Without a media record of the rooms media type, no request is made and the sub
            ' reports "Not Rooms Media Configured".
            objMediaRec = New EposDatabase.cMedia().FindMediaType(EposDatabase.cMediaRec.eNumMediaTypes.enRooms)
            If Not objMediaRec Is Nothing Then
                ' Main change is for Winebase devices added in Rooms which have been converted to CASH media type and don't have the owner flag set to ECR.
                ' Need to post with the enRooms media id instead of the cash media Id
                If objRoomsInterface.RoomsSystem = EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.enExternalDevice Then
                    ' Nothing and zero length are tested separately because reading Length on
                    ' Nothing would throw.
                    If szPaymentMethod Is Nothing Then
                        szPaymentMethod = CStr(objMediaRec.m_lMediaNo)
                    Else
                        If szPaymentMethod.Length = 0 Then
                            szPaymentMethod = CStr(objMediaRec.m_lMediaNo)
                        End If
                    End If
                End If

                Dim lRequestPort As Integer
                ' ConnectedToEcr is treated as a terminal number. After the Select, 0 means this
                ' terminal talks to the device itself, and a positive value means the request is
                ' forwarded to that terminal.
                lRequestPort = CInt(objRoomsInterface.ConnectedToEcr)
                Select Case objRoomsInterface.CommsMode
                    Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.enSiteSetupSerialEPos
                        ' A device attached to this very terminal is reached locally. For example,
                        ' with the device on terminal 3, terminal 3 clears the port to 0, while
                        ' terminal 5 keeps 3 and forwards the request.
                        If lRequestPort = gblOptions.cThisECR.EcrNo Then
                            lRequestPort = 0
                        End If

                    Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.enSiteSetupSerialEthernet
                        ' Serial-over-Ethernet is always handled locally, whatever terminal the
                        ' site names.
                        lRequestPort = 0

                    Case Else
                        ' Not supported
                        objRetValue.m_bError = True
                        objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Comms Method Not Supported")
                End Select

                If Not objRetValue.m_bError Then
                    If lRequestPort > 0 Then
                        ' Looks up the target terminal in the cached terminal file. If it is
                        ' missing, the error text names the terminal number that was searched for.
                        objForwarded = objFile.FindCache(lRequestPort)
                        If Not objForwarded Is Nothing Then
                            Dim objTcp2 As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                            ' On a failed connect, the error names the terminal by its formatted
                            ' description with IP.
                            If objTcp2.Connect(objForwarded, 16000) Then
                                Dim objRoomResult As EposComms.cTCPClient2.cRoomInfoResult
                                ' The other terminal gets everything needed to run the enquiry
                                ' itself: location, site, area, room, payment method, clerk,
                                ' terminal and the enquiry parameters.
                                objRoomResult = objTcp2.GetRoomInfo(EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                    objRetValue.SiteID, _
                                                                    objRetValue.AreaID, _
                                                                    objRoomsInterface, _
                                                                    objRetValue.RoomNo, _
                                                                    szPaymentMethod, _
                                                                    objCurrentClerk, _
                                                                    objThisEcr, _
                                                                    iRequestType, _
                                                                    szInquiryInformation, _
                                                                    iMaximumReturnedMatches)

                                ' The connection is dropped right after the single request, before
                                ' its result is examined.
                                objTcp2.Disconnect()

                                ' Success is judged only by an empty error description. The room
                                ' number and guest array from the reply go to the guest list
                                ' together with objRetValue.
                                If objRoomResult.m_szErrorDesc.Length = 0 Then
                                    ShowExternalDeviceGuestList(objRoomResult.m_szRoomNo, objRoomResult.m_arrGuestInfo, objRetValue, iRequestType, szInquiryInformation, iMaximumReturnedMatches, objRoomsInterface)
                                Else
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = objRoomResult.m_szErrorDesc
                                End If
                            Else
                                objRetValue.m_bError = True
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Failed To Connect To Terminal #1", New String() {objForwarded.FormattedDescriptionWithIP})
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Terminal #1 Not Found", New String() {lRequestPort.ToString})
                        End If
                    Else
                        ' The local path initialises device comms from the site record and opens
                        ' the port. It makes one guest request, using the interface's profit
                        ' centre and time-out and this terminal's number.
                        Dim objComms As New EposDatabase.cExternalDeviceRoomComms(gblOptions.szAppPath)
                        objComms.Init(objRoomsInterface)
                        Dim objRe As EposDatabase.cExternalDeviceRoomComms.cOpenPortResult

                        objRe = objComms.OpenPort()
                        If objRe.m_bOpen Then
                            Dim objRoomResult As EposDatabase.cExternalDeviceRoomComms.cRoomResult

                            objRoomResult = objComms.GetGuestInfo(objRetValue.RoomNo, _
                                                                  gblOptions.cThisECR.EcrNo, _
                                                                  objRetValue.SiteID, _
                                                                  objRetValue.AreaID, _
                                                                  EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                  objCurrentClerk.ClerkID, _
                                                                  objRoomsInterface.ProfitCentre, _
                                                                  szPaymentMethod, _
                                                                  szInquiryInformation, _
                                                                  iMaximumReturnedMatches, _
                                                                  iRequestType, _
                                                                  objRoomsInterface.TimeOut)

                            ' The port is closed before the reply is acted on, so the guest dialog
                            ' never runs with the port held open.
                            objComms.Close()
                            If Not objRoomResult.m_bError Then
                                ShowExternalDeviceGuestList(objRoomResult.m_szRoomNo, objRoomResult.m_arrGuestInfo, objRetValue, iRequestType, szInquiryInformation, iMaximumReturnedMatches, objRoomsInterface)
                            Else
                                objRetValue.m_bError = True
                                objRetValue.m_szError = objRoomResult.m_szErrorDesc
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = objRe.m_szError
                        End If
                        ' This cleanup runs whether or not OpenPort succeeded, so a failed open
                        ' still releases the comms object.
                        objComms.Close()
                        objComms.Dispose()
                        objComms = Nothing
                    End If
                End If
            Else
                objRetValue.m_bError = True
                objRetValue.m_szError = "Not Rooms Media Configured"
            End If
        Else
            objRetValue.m_bError = True
        End If
    End Sub

    ''' <summary>
    ''' Kinetics guest lookup
    ''' </summary>
    Private Sub GetKineticsRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                                ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)
        ' Only occupants with AllowBarPosting are kept. A room whose occupants all refuse posting
        ' therefore ends as "No Guests Found" rather than as an error.
        Dim arrGuests As New ArrayList
        ' szError starts as an empty string. Any non-empty value set below ends the lookup as an
        ' error.
        Dim szError As New String(CType(String.Empty, Char()))
        Dim objKinetics As New cKinetics(gblOptions.cThisECR, gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut, gblOptions.objProxyDetails)
        Dim objOccupants As SoapApis.KxRoomsReference.BedroomOccupants = Nothing
        Dim objOccupant As SoapApis.KxRoomsReference.BedroomOccupant = Nothing

        ' The enquiry uses room, site and area. A Nothing response reports the client's
        ' LastException, and a response with a non-None error code reports its ErrorText.
        objOccupants = objKinetics.CheckRoomOccupant(objRetValue.RoomNo, objRetValue.SiteID, objRetValue.AreaID)
        If Not objOccupants Is Nothing Then
            If objOccupants.Error.ErrorCode = SoapApis.KxRoomsReference.KxError.None Then
                For Each objOccupant In objOccupants.Results
                    If objOccupant.AllowBarPosting Then
                        arrGuests.Add(objOccupant)
                    End If
                Next
            Else
                szError = objOccupants.Error.ErrorText
            End If
        Else
            szError = objKinetics.LastException
        End If

        Dim frmGuest As frmSelectGuest
        Dim bFound As Boolean
        Dim szName As String
        ' An error text that is Nothing also counts as success here, because VB string comparison
        ' treats Nothing as equal to an empty string.
        If szError <> String.Empty Then
            objRetValue.m_bError = True
            objRetValue.m_szError = szError
        Else
            frmGuest = Nothing
            For Each objOccupant In arrGuests
                szName = objOccupant.PersonName
                ' When an event title is present, it replaces the person's name in the list.
                If objOccupant.EventTitle <> String.Empty Then
                    szName = objOccupant.EventTitle
                End If
                ' The form is created on the first kept occupant only. With none kept it is never
                ' created, which is why disposal sits inside the bFound branch.
                If frmGuest Is Nothing Then
                    frmGuest = New frmSelectGuest(objRetValue.RoomNo, False, False, False)
                End If
                ' The occupant object is stored as ItemData1, so its PersonID and EventModuleID
                ' can be read back once the dialog closes.
                frmGuest.AddGuest(objOccupant.RoomName, szName, objOccupant, Nothing, 0, 0)
                bFound = True
            Next

            If bFound Then
                frmGuest.ShowDialog(m_ObjBaseForm)
                ' Anything other than OK counts as a cancel, giving m_bError with empty text.
                If frmGuest.DialogResult = DialogResult.OK Then
                    objRetValue.m_szGuestName = frmGuest.GuestName
                    objRetValue.m_iPersonID = CType(frmGuest.ItemData1, SoapApis.KxRoomsReference.BedroomOccupant).PersonID
                    objRetValue.m_iEventModuleID = CType(frmGuest.ItemData1, SoapApis.KxRoomsReference.BedroomOccupant).EventModuleID
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = String.Empty
                End If
                frmGuest.Dispose()
                frmGuest = Nothing
            Else
                objRetValue.m_bError = True
                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
            End If
        End If
        ' The client is disposed on the error, empty and selection paths alike.
        objKinetics.Dispose()
        objKinetics = Nothing
    End Sub

    ''' <summary>
    ''' Fidelio guest lookup
    ''' </summary>
    Private Sub GetFidelioRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                               ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec, _
                               ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                               ByVal objThisEcr As EposDatabase.cECRRec, _
                               ByVal szPaymentMethod As String, _
                               ByVal iRequestType As Integer, _
                               ByVal szInquiryInformation As String, _
                               ByVal iMaximumReturnedMatches As Integer)
        ' Serial-via-EPOS reuses the external device path with a zero value to post.
        ' Serial-over-Ethernet talks to the interface directly, and any other mode reports "Not
        ' Supported".
        Select Case objRoomsInterface.CommsMode
            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.enSiteSetupSerialEPos
                GetExternalDeviceRoom(objRetValue, objRoomsInterface, objCurrentClerk, 0D, objThisEcr, szPaymentMethod, iRequestType, szInquiryInformation, iMaximumReturnedMatches)

            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.enSiteSetupSerialEthernet
                Dim objComms As New cFidelioRoomsComms
                ' Each direct request takes a fresh number from the control table's sequence
                ' counter before anything is sent.
                Dim iSequenceNo As Integer = CInt(New EposDatabase.cControl().NextNumber(EposDatabase.cControl.ControlTypes.enFidelioSequenceNo))
                ' The connection is set up from the interface URL, its time-out and IPPort
                ' converted to Integer, along with the current site ID.
                objComms.Init(gblOptions.szAppPath, objRetValue.SiteID, objRoomsInterface.URL, objRoomsInterface.TimeOut, CInt(objRoomsInterface.IPPort))
                Dim objResult As cFidelioRoomsComms.cGetRoomInfoResult = objComms.GetRoomInfo(gblOptions.cThisECR.EcrNo, iSequenceNo, objRetValue.RoomNo)
                If objResult.m_bError Then
                    objRetValue.m_bError = True
                    objRetValue.m_szError = objResult.m_szError
                Else
                    ' Only a Nothing guest array counts as nobody checked in. Any other array
                    ' opens the picker with whatever entries it holds.
                    If Not objResult.m_arrGuestDetails Is Nothing Then
                        Dim frmGuest As New frmSelectGuest(objRetValue.RoomNo, False, False, False)
                        Dim objSelected As cFidelioRoomsComms.cGetRoomInfoResult.cGuestDetail = Nothing
                        For Each objGuest As cFidelioRoomsComms.cGetRoomInfoResult.cGuestDetail In objResult.m_arrGuestDetails
                            ' Every entry shows the room number from the reply, not the one that
                            ' was requested.
                            frmGuest.AddGuest(objResult.m_szRoomNo, objGuest.m_szGuestName, objGuest, Nothing, 0, 0)
                        Next
                        frmGuest.ShowDialog(m_ObjBaseForm)
                        If frmGuest.DialogResult = DialogResult.OK Then
                            ' The guest number becomes the folio ID as text, and the name is taken
                            ' from the record. If OK returns no selection, the result keeps no
                            ' guest but is not marked as an error.
                            objSelected = CType(frmGuest.ItemData1, cFidelioRoomsComms.cGetRoomInfoResult.cGuestDetail)
                            If Not objSelected Is Nothing Then
                                objRetValue.m_szFolioID = CStr(objSelected.m_iGuestNo)
                                objRetValue.m_szGuestName = objSelected.m_szGuestName
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = String.Empty
                        End If
                        frmGuest.Dispose()
                        frmGuest = Nothing
                    Else
                        objRetValue.m_bError = True
                        objRetValue.m_szError = "No Guests Check In"
                    End If
                End If

            Case Else
                objRetValue.m_bError = True
                objRetValue.m_szError = "Not Supported"
        End Select
    End Sub

    ''' <summary>
    ''' Welcome Systems guest lookup
    ''' </summary>
    Private Sub GetWelcomeSystemsRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                                      ByVal szRoomNo As String, _
                                      ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec, _
                                      ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                      ByVal objThisEcr As EposDatabase.cECRRec, _
                                      ByVal szPaymentMethod As String, _
                                      ByVal iRequestType As Integer, _
                                      ByVal szInquiryInformation As String, _
                                      ByVal iMaximumReturnedMatches As Integer)
        ' Only the web-service comms mode uses the web client. Every other mode goes through
        ' GetExternalDeviceRoom with a zero value to post.
        Select Case objRoomsInterface.CommsMode
            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.enWebService
                ' The client takes the global web logging and tracing flags, the site credentials,
                ' the current site ID and the location code.
                Dim objWelcome As New cWelcomeSystemsRooms(gblOptions.cThisECR, _
                                                           gblOptions.szAppPath, _
                                                           objRoomsInterface.URL, _
                                                           objRoomsInterface.TimeOut, _
                                                           EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebLogging), _
                                                           EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebTracing), _
                                                           objRoomsInterface.UserName, _
                                                           objRoomsInterface.Password, _
                                                           objRetValue.SiteID, _
                                                           EposDatabase.cGlobalOptions.GetOption.LocationCode)
                ' A failed logon is reported as the generic "Unknown Error" text, not as the
                ' logon's own message.
                If Not objWelcome.Logon().m_bError Then
                    Dim objAccounts As cWelcomeSystemsRooms.cGetRoomAccountsResult = objWelcome.GetRoomAccounts(szRoomNo, -1)
                    If objAccounts.m_bError Then
                        objRetValue.m_bError = True
                        objRetValue.m_szError = objAccounts.m_szError
                    ElseIf Not objAccounts.m_arrRoomInfo Is Nothing Then
                        ' An empty room number opens the picker in its show-all mode.
                        Dim bShowAll As Boolean = False
                        If szRoomNo.Length = 0 Then
                            bShowAll = True
                        End If
                        Dim bFound As Boolean = False
                        Dim frmGuest As New frmSelectGuest(szRoomNo, True, bShowAll, False)
                        For Each objRoom As cWelcomeSystemsRooms.cRoomInfo In objAccounts.m_arrRoomInfo
                            ' Rooms with no guests add nothing. Each guest entry carries the guest
                            ' as ItemData1 and its room as ItemData2, and shows that room's
                            ' balance.
                            If Not objRoom.m_arrGuests Is Nothing AndAlso objRoom.m_arrGuests.Length > 0 Then
                                For Each objGuest As cWelcomeSystemsRooms.cGuestInfo In objRoom.m_arrGuests
                                    frmGuest.AddGuest(objRoom.m_szRoomNo, objGuest.m_szName, objGuest, objRoom, CDbl(objRoom.m_dBalance), 0)
                                    bFound = True
                                Next
                            End If
                        Next
                        If bFound Then
                            frmGuest.ShowDialog(m_ObjBaseForm)
                            If frmGuest.DialogResult = DialogResult.OK Then
                                Dim objSelectedGuest As cWelcomeSystemsRooms.cGuestInfo = CType(frmGuest.ItemData1, cWelcomeSystemsRooms.cGuestInfo)
                                ' The room taken from ItemData2 supplies the folio and also
                                ' overwrites objRetValue.RoomNo. A pick among several listed rooms
                                ' can therefore change the room being charged.
                                Dim objSelectedRoom As cWelcomeSystemsRooms.cRoomInfo = CType(frmGuest.ItemData2, cWelcomeSystemsRooms.cRoomInfo)
                                If Not objSelectedGuest Is Nothing Then
                                    objRetValue.m_szGuestName = frmGuest.GuestName
                                    If Not objSelectedRoom Is Nothing Then
                                        objRetValue.m_szFolioID = objSelectedRoom.m_szFolio
                                        objRetValue.RoomNo = objSelectedRoom.m_szRoomNo
                                    End If
                                End If
                            Else
                                objRetValue.m_bError = True
                                objRetValue.m_szError = String.Empty
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                        End If
                        ' The form is disposed on both the found and not-found paths.
                        frmGuest.Dispose()
                        frmGuest = Nothing
                    Else
                        ' A Nothing room-info array without an error flag is reported as "No
                        ' Guests".
                        objRetValue.m_bError = True
                        objRetValue.m_szError = "No Guests"
                    End If
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Unknown Error")
                End If
                objWelcome.Dispose()
                objWelcome = Nothing

            Case Else
                GetExternalDeviceRoom(objRetValue, objRoomsInterface, objCurrentClerk, 0D, objThisEcr, szPaymentMethod, iRequestType, szInquiryInformation, iMaximumReturnedMatches)
        End Select
    End Sub

    ''' <summary>
    ''' Mews guest lookup
    ''' </summary>
    Private Sub GetMewsRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                            ByVal szRoomNo As String, _
                            ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)
        ' A site ID is required. Without one, no request is made and the sub reports "No Room
        ' SiteID Configured".
        If objRetValue.SiteID.Length > 0 Then
            Dim objMews As New cMewsRequests(gblOptions.cThisECR, _
                                             gblOptions.szAppPath, _
                                             objRoomsInterface.URL, _
                                             objRoomsInterface.TimeOut, _
                                             EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebLogging), _
                                             EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebTracing), _
                                             objRoomsInterface.UserName, _
                                             objRoomsInterface.Password, _
                                             EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                             gblOptions.szVersionString)
            ' Guests are requested by room number, with an empty first argument.
            Dim objResult As cMewsRequests.cGetRoomGuestsResult = objMews.getRoomGuests(String.Empty, objRetValue.RoomNo)
            If Not objResult.m_bError Then
                Dim frmGuest As New frmSelectGuest(objRetValue.RoomNo, False, False, False)
                Dim bFound As Boolean = False
                Dim objCustomer As cMewsRequests.cCustomersRec
                If Not objResult.m_arrRecords Is Nothing Then
                    Dim szName As String
                    For Each objCustomer In objResult.m_arrRecords
                        ' The name is built from title, first and last name. Records whose
                        ' formatted name comes out empty are left out of the list.
                        szName = EposDatabase.cUtilities.FormatName(objCustomer.m_szTitle, objCustomer.m_szFirstName, objCustomer.m_szLastName)
                        If szName.Length > 0 Then
                            ' The list's first column shows the reservation ID, and the whole
                            ' customer record is stored as the item data.
                            frmGuest.AddGuest(objCustomer.m_objReservation.m_szId, szName, objCustomer, Nothing, 0, 0)
                            bFound = True
                        End If
                    Next
                End If
                If bFound Then
                    frmGuest.ShowDialog(m_ObjBaseForm)
                    If frmGuest.DialogResult = DialogResult.OK Then
                        ' The selection is read through the list item's ItemData, not ItemData1. A
                        ' missing item or missing data after OK is treated exactly like a cancel.
                        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = frmGuest.SelectedItem
                        If Not objItem Is Nothing Then
                            objCustomer = CType(objItem.ItemData, cMewsRequests.cCustomersRec)
                            If Not objCustomer Is Nothing Then
                                objRetValue.m_szGuestName = frmGuest.GuestName
                                ' The folio ID comes from the reservation's customer ID, and the
                                ' booking reference comes from the reservation ID.
                                objRetValue.m_szFolioID = objCustomer.m_objReservation.m_szCustomerID
                                objRetValue.m_szBookingRef = objCustomer.m_objReservation.m_szId
                            Else
                                objRetValue.m_bError = True
                                objRetValue.m_szError = String.Empty
                            End If
                        Else
                            objRetValue.m_bError = True
                            objRetValue.m_szError = String.Empty
                        End If
                    Else
                        objRetValue.m_bError = True
                        objRetValue.m_szError = String.Empty
                    End If
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                End If
                ' The form is disposed whether or not any guest was found.
                frmGuest.Dispose()
                frmGuest = Nothing
            Else
                objRetValue.m_bError = True
                objRetValue.m_szError = objResult.m_szError
            End If
        Else
            objRetValue.m_bError = True
            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Room SiteID Configured")
        End If
    End Sub

    ''' <summary>
    ''' RezLynx guest lookup
    ''' </summary>
    Private Sub GetRezLynxRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                               ByVal szRoomNo As String, _
                               ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)
        ' A site ID is required. Without one, neither logon nor log-off is attempted.
        If objRetValue.SiteID.Length > 0 Then
            ' szSessionID starts empty. It is handed to RezLynxLogin and then used for the folio
            ' request and the log-off.
            Dim szSessionID As New String(CType(String.Empty, Char()))
            Dim objResponse As New cRezlynxSoapRequests.cResponse
            Dim objFolioInfo As cRezlynxSoapRequests.cpmsbkg_RoomFolioInfoV2Item = Nothing
            ' The loop is a small state machine. It begins at eLogon, and each stage that finishes
            ' with no error moves eStage to the enum value one higher.
            Dim eStage As EngineEnums.eRoomsCommsStageGetNames = EngineEnums.eRoomsCommsStageGetNames.eLogon
            Dim objRezlynx As New cRezlynx(gblOptions.cThisECR, _
                                           gblOptions.szAppPath, _
                                           objRoomsInterface.URL, _
                                           objRoomsInterface.TimeOut, _
                                           EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebLogging), _
                                           EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.enRoomsWebTracing))
            ' The loop runs while the latest response carries a zero exception code. The paths
            ' inside leave through Exit Do after a log-off.
            Do While objResponse.ExceptionCode = 0
                Select Case eStage
                    Case EngineEnums.eRoomsCommsStageGetNames.eLogon
                        objResponse = RezLynxLogin(objRezlynx, objRetValue.SiteID, objRetValue.AreaID, objRoomsInterface.UserName, objRoomsInterface.Password, szSessionID)

                    Case EngineEnums.eRoomsCommsStageGetNames.eGetnames
                        ' Folio information is requested by room number and returned through
                        ' objFolioInfo.
                        objResponse = objRezlynx.GetRoomFolioInfoV2(szSessionID, cRezlynxSoapRequests.epmsbkg_RoomFolioInfoReq_RetrievalMethod.RoomNumber, objRetValue.RoomNo, objFolioInfo)
                        If objResponse.ExceptionCode = 0 Then
                            Dim frmGuest As New frmSelectGuest(objRetValue.RoomNo, False, False, False)
                            Dim bFound As Boolean = False
                            Dim objFolioItem As cRezlynxSoapRequests.cpmsbkg_RoomFolioInfoV2FolioItem = Nothing
                            If Not objFolioInfo Is Nothing AndAlso Not objFolioInfo.RoomFolioItems Is Nothing Then
                                Dim szName As String
                                For Each objFolioItem In objFolioInfo.RoomFolioItems
                                    ' Only folio items with a non-zero postsAllowed and a
                                    ' non-empty formatted name are offered.
                                    If objFolioItem.postsAllowed <> 0 Then
                                        szName = EposDatabase.cUtilities.FormatName(objFolioItem.salutation, objFolioItem.forename, objFolioItem.surname)
                                        If szName.Length > 0 Then
                                            ' Every entry shows the folio info's BookRefRoomRef,
                                            ' not a per-guest room number.
                                            frmGuest.AddGuest(objFolioInfo.BookRefRoomRef, szName, objFolioItem, Nothing, 0, 0)
                                            bFound = True
                                        End If
                                    End If
                                Next
                            End If
                            If bFound Then
                                frmGuest.ShowDialog(m_ObjBaseForm)
                                If frmGuest.DialogResult = DialogResult.OK Then
                                    objRetValue.m_szGuestName = frmGuest.GuestName
                                    ' The chosen item's folio number becomes the folio ID as text.
                                    ' The booking reference is shared by all items of the folio
                                    ' info.
                                    objRetValue.m_szFolioID = CStr(CType(frmGuest.ItemData1, cRezlynxSoapRequests.cpmsbkg_RoomFolioInfoV2FolioItem).number)
                                    objRetValue.m_szBookingRef = objFolioInfo.BookRefRoomRef
                                Else
                                    ' A cancel sets both a non-zero exception code and m_bError.
                                    ' The check below then logs off and leaves the loop.
                                    objResponse.ExceptionCode = 9999
                                    objResponse.ExceptionDescription = String.Empty
                                    objRetValue.m_bError = True
                                    objRetValue.m_szError = String.Empty
                                End If
                            Else
                                ' With no postable guests, m_bError is set so the next check logs
                                ' off instead of advancing.
                                objRetValue.m_bError = True
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                            End If
                            frmGuest.Dispose()
                            frmGuest = Nothing
                        End If

                    Case EngineEnums.eRoomsCommsStageGetNames.eLogoff
                        objResponse = RezLynxLogOff(szSessionID, objRezlynx)
                        Exit Do
                End Select

                ' After every stage, an error already in the result leads to a log-off and exit.
                ' Otherwise a zero code advances the stage, while a non-zero code copies its
                ' description and sets the message box title before logging off. A log-off is
                ' tried on each of these exits, including when logon itself failed.
                If Not objRetValue.m_bError Then
                    If Not objResponse Is Nothing Then
                        If objResponse.ExceptionCode = 0 Then
                            ' For example, a successful logon moves eLogon to eGetnames, and a
                            ' successful pick moves eGetnames to eLogoff, which logs off and
                            ' exits.
                            eStage = CType(eStage + 1, EngineEnums.eRoomsCommsStageGetNames)
                        Else
                            If Not objResponse Is Nothing Then
                                objRetValue.m_szError = objResponse.ExceptionDescription
                            Else
                                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Unknown Error")
                            End If
                            objRetValue.m_szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("RezLynx Error")
                            objRetValue.m_bError = True
                            objResponse = RezLynxLogOff(szSessionID, objRezlynx)
                            Exit Do
                        End If
                    End If
                Else
                    objResponse = RezLynxLogOff(szSessionID, objRezlynx)
                    Exit Do
                End If
            Loop
            ' The client is disposed once the loop ends, whichever way it left.
            objRezlynx.Dispose()
            objRezlynx = Nothing
        Else
            objRetValue.m_bError = True
            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Room SiteID Configured")
        End If
    End Sub

    ''' <summary>
    ''' High Level Software guest lookup
    ''' </summary>
    Private Sub GetHighLevelSoftwareRoom(ByRef objRetValue As PosLink.cEnterRoomResult, _
                                         ByVal szRoomNo As String, _
                                         ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec)
        ' The form is built before the request, with its second flag set. It is disposed at the
        ' end on every path, including a Nothing result.
        Dim frmGuest As New frmSelectGuest(objRetValue.RoomNo, True, False, False)
        Dim bFound As Boolean = False
        Dim objResult As cHighLevelSoftware.cGetRoomInfoResult = Nothing
        Dim objHighLevel As New cHighLevelSoftware(gblOptions.cThisECR, _
                                                   gblOptions.szAppPath, _
                                                   EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                   EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                   objRoomsInterface.UserName, _
                                                   objRoomsInterface.Password, _
                                                   objRoomsInterface.URL, _
                                                   objRetValue.SiteID, _
                                                   objRoomsInterface.TimeOut, _
                                                   gblOptions.szVersionString)
        ' A Nothing result is reported through the client's LastException. A result with m_bError
        ' reports its own error text.
        objResult = objHighLevel.GetRoomInfo(objRetValue.RoomNo)
        If Not objResult Is Nothing Then
            Dim objBooking As cHighLevelSoftware.cBookingInfo
            If Not objResult.m_bError Then
                If Not objResult.m_arrBookings Is Nothing Then
                    For Each objBooking In objResult.m_arrBookings
                        If Not objBooking.m_arrFolio Is Nothing Then
                            For Each objFolio As cHighLevelSoftware.cBookingInfo.cFolioInfo In objBooking.m_arrFolio
                                ' One entry is added per folio. The booking is the item data and
                                ' the folio balance is shown, so picking any folio of a booking
                                ' returns the same booking.
                                frmGuest.AddGuest(objBooking.m_szRoomNo, objFolio.m_szGuestName, objBooking, Nothing, objFolio.m_dBalance, 0)
                                bFound = True
                            Next
                        End If
                    Next
                End If
            Else
                objRetValue.m_bError = True
                objRetValue.m_szError = objResult.m_szError
            End If

            ' The dialog is skipped when the service already reported an error.
            If Not objRetValue.m_bError Then
                If bFound Then
                    frmGuest.ShowDialog(m_ObjBaseForm)
                    If frmGuest.DialogResult = DialogResult.OK Then
                        ' Only the guest name is copied back; no folio ID or booking reference is
                        ' set by this system.
                        objBooking = CType(frmGuest.ItemData1, cHighLevelSoftware.cBookingInfo)
                        If Not objBooking Is Nothing Then
                            objRetValue.m_szGuestName = frmGuest.GuestName
                        End If
                    Else
                        objRetValue.m_bError = True
                        objRetValue.m_szError = String.Empty
                    End If
                Else
                    objRetValue.m_bError = True
                    objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Guests Found")
                End If
            End If
        Else
            objRetValue.m_bError = True
            objRetValue.m_szError = objHighLevel.LastException
        End If
        frmGuest.Dispose()
        frmGuest = Nothing
        objHighLevel.Dispose()
        objHighLevel = Nothing
    End Sub

    ''' <summary>
    ''' Intilaises the Site Ids
    ''' </summary>
    ''' <param name="arrSiteIDS"></param>
    ''' <param name="arrValidIDS"></param>
    ''' <remarks></remarks>
    Private Sub InitSiteIds(ByVal arrSiteIDS As SortedList, ByVal objThisEcr As EposDatabase.cECRRec, ByRef arrValidIDS As SortedList)
        ' Copies entries from arrSiteIDS into arrValidIDS with their original keys and values. An
        ' entry is copied only when its record is enabled, its site details are in the cache, and
        ' its rooms system is not enNone.
        Dim objRooms As New EposDatabase.cRoomSiteIdsDetail
        Dim objRecord As EposDatabase.cReasonCodesRec
        Dim objDetail As EposDatabase.cRoomSiteIdsDetailRec
        Dim dctNext As DictionaryEntry
        Dim enumerator As IDictionaryEnumerator

        ' A Nothing list leaves arrValidIDS unchanged, which EnterRoom reads as no rooms system
        ' configured.
        If Not arrSiteIDS Is Nothing Then
            enumerator = arrSiteIDS.GetEnumerator
            While enumerator.MoveNext
                dctNext = CType(enumerator.Current, DictionaryEntry)
                objRecord = CType(dctNext.Value, EposDatabase.cReasonCodesRec)
                If objRecord.m_bDisabled = False Then
                    objDetail = objRooms.FindCache(objRecord.m_lCodeNo)
                    If Not objDetail Is Nothing Then
                        If objDetail.RoomsSystem <> EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.enNone Then
                            ' A terminal with a positive RoomSiteID keeps only the entry with that
                            ' code number. For example, RoomSiteID 4 with qualifying codes 2, 4
                            ' and 7 keeps only 4. With no terminal, or a RoomSiteID of 0, every
                            ' qualifying entry is kept.
                            If Not objThisEcr Is Nothing Then
                                ' If you have a default site it will be the only one that can be selected.
                                If objThisEcr.RoomSiteID > 0 Then
                                    If objThisEcr.RoomSiteID = objRecord.m_lCodeNo Then
                                        ' SortedList.Add throws on a duplicate key. Keys from the
                                        ' source SortedList are unique, provided arrValidIDS
                                        ' starts empty, as EnterRoom's new list does.
                                        arrValidIDS.Add(dctNext.Key, dctNext.Value)
                                    End If
                                Else
                                    arrValidIDS.Add(dctNext.Key, dctNext.Value)
                                End If
                            Else
                                arrValidIDS.Add(dctNext.Key, dctNext.Value)
                            End If
                        End If
                    End If
                End If ' If Not objRecord.m_bDisabled Then
            End While
        End If
    End Sub

    ''' <summary>
    ''' Finds the room a sale is charged to: the rooms site (the terminal's own, the only one set up,
    ''' or one the user picks), the room number (asked for when none is given, then formatted with
    ''' the site's mask) and the guest, through the lookup of the site's rooms system as PostToRoom
    ''' posts to it. A manual site takes the room as entered. Always returns a result; a cancel sets
    ''' m_bError and m_bUserCanceled with no text.
    ''' </summary>
    Private Function EnterRoom(ByVal szRoomNo As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal dValueToPost As Decimal, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szPaymentMethod As String) As cEnterRoomResult
        ' The string fields are set to empty so they hold a value on every return path, including
        ' the early ones.
        Dim objRetValue As New cEnterRoomResult
        objRetValue.m_szError = String.Empty
        objRetValue.m_szMsgBoxTitleText = String.Empty
        objRetValue.m_szGuestName = String.Empty
        ' A Nothing room number is treated as empty, so the user is prompted for one.
        If szRoomNo Is Nothing Then szRoomNo = String.Empty

        ' The rooms site.
        Dim arrValidIDS As New SortedList
        ' The cached site reason codes pass through InitSiteIds, so only enabled sites with a real
        ' rooms system, restricted to the terminal default if one is set, can be chosen.
        InitSiteIds(New EposDatabase.cReasonCodes().GetCacheArray(EposDatabase.cReasonCodes.eReasonCodes.RoomSiteIDS), objThisEcr, arrValidIDS)
        If arrValidIDS.Count = 0 Then
            objRetValue.m_bError = True
            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Rooms System Configured")
            Return objRetValue
        End If
        Dim objSiteRec As EposDatabase.cReasonCodesRec = Nothing
        ' A single valid site is used without asking, which covers a terminal bound to a default
        ' site.
        If arrValidIDS.Count = 1 Then
            objSiteRec = CType(arrValidIDS.GetByIndex(0), EposDatabase.cReasonCodesRec)
        Else
            Dim objFrm As New frmSelectReasonCode()
            objFrm.InitList(arrValidIDS, EposDatabase.cUsrTxt.Txt("Room Site IDS"))
            objFrm.ShowDialog(m_ObjBaseForm)
            If objFrm.DialogResult = DialogResult.OK Then
                ' The picker returns only a code number, so it is mapped back to its record here.
                ' If the dialog is not OK or no code matches, objSiteRec stays Nothing and the
                ' call returns as a cancel.
                For Each objEntry As DictionaryEntry In arrValidIDS
                    Dim objRec As EposDatabase.cReasonCodesRec = CType(objEntry.Value, EposDatabase.cReasonCodesRec)
                    If objRec IsNot Nothing AndAlso objRec.m_lCodeNo = objFrm.SelectedReason Then
                        objSiteRec = objRec
                        Exit For
                    End If
                Next
            End If
            objFrm.Dispose()
            objFrm = Nothing
            If objSiteRec Is Nothing Then
                objRetValue.m_bError = True
                objRetValue.m_bUserCanceled = True
                Return objRetValue
            End If
        End If
        ' The site details are fetched by code number. InitSiteIds has already confirmed a cached
        ' record exists for it.
        Dim objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec = New EposDatabase.cRoomSiteIdsDetail().FindCache(objSiteRec.m_lCodeNo)
        ' The reason code's ItemData and ItemData2 become the site and area IDs that the lookups
        ' send. Its code number is kept as the site offset.
        objRetValue.SiteID = objSiteRec.ItemData
        objRetValue.AreaID = objSiteRec.ItemData2
        objRetValue.m_objRoomSiteDetailsRec = objRoomsInterface
        objRetValue.m_lRoomsSiteIdOffset = objSiteRec.m_lCodeNo

        ' The room number.
        If szRoomNo.Length = 0 Then
            ' The room entry dialog accepts room cards and closes itself after the configured
            ' dialog time-out. Any result other than OK, or an entry blank after trimming, ends as
            ' a cancel.
            Dim objEntry As New frmEntry(EposDatabase.cUsrTxt.Txt("Enter Room No"), EposDatabase.cMagCardConfig.eNumCardTypes.eRoom, 0, False, False, String.Empty)
            objEntry.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            objEntry.ShowDialog(m_ObjBaseForm)
            If objEntry.DialogResult = DialogResult.OK Then szRoomNo = Trim(objEntry.ReturnString)
            objEntry.Dispose()
            objEntry = Nothing
            If szRoomNo.Length = 0 Then
                objRetValue.m_bError = True
                objRetValue.m_bUserCanceled = True
                Return objRetValue
            End If
        End If
        ' Passed-in and typed room numbers are both formatted with the site mask, and the lookups
        ' see only the formatted value.
        szRoomNo = FormatRoomNo(szRoomNo, objRoomsInterface)
        objRetValue.RoomNo = szRoomNo

        ' The guest, from the site's rooms system. A plain room enquiry: no request type, enquiry
        ' text or match limit.
        Select Case objRoomsInterface.RoomsSystem
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRoomsByRef
                GetStockNetRoom(objRetValue, szRoomNo)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eKinetics
                GetKineticsRoom(objRetValue, objRoomsInterface)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eTelvoLio
                GetTelvoLioRoom(objRetValue, szRoomNo, objRoomsInterface)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eFidelio
                ' Zeros and an empty string make this a plain enquiry, with no request type,
                ' enquiry text or match limit.
                GetFidelioRoom(objRetValue, objRoomsInterface, objCurrentClerk, objThisEcr, szPaymentMethod, 0, String.Empty, 0)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eWelcome
                GetWelcomeSystemsRoom(objRetValue, szRoomNo, objRoomsInterface, objCurrentClerk, objThisEcr, szPaymentMethod, 0, String.Empty, 0)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eMews
                GetMewsRoom(objRetValue, szRoomNo, objRoomsInterface)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eHighLevelSoftware
                GetHighLevelSoftwareRoom(objRetValue, szRoomNo, objRoomsInterface)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eRezlynx
                GetRezLynxRoom(objRetValue, szRoomNo, objRoomsInterface)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eSHL, EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eC3,
                 EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.enExternalDevice
                ' This is the only lookup that receives dValueToPost. The others pass a zero value
                ' or none.
                GetExternalDeviceRoom(objRetValue, objRoomsInterface, objCurrentClerk, dValueToPost, objThisEcr, szPaymentMethod, 0, String.Empty, 0)
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.eManual
                ' No system to ask: the room stands as entered.
            Case Else
                objRetValue.m_bError = True
                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("No Rooms System Configured")
        End Select
        Return objRetValue
    End Function
End Class
