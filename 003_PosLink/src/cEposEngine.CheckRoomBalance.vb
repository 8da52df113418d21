' Looks up the guest room linked to the current transaction, fetches its account balance from the
' rooms system configured for the room's site, and shows it in a balance form. Every supported
' system takes the same path: build a client, request the account, fill frmShowRoomsBalance with
' guests and lines, show it modally, and call AddRoomSettleMentBalance when the operator confirms
' and finalises. Several configured systems only return "Not Supported". The outcome goes back to
' the caller in a KEYRETURN_STRUCT, and the payment screen opens only after a settlement line is
' added. A second routine fills blank posting codes on room summary items with the first media or
' POS charge code set up for a site.
Option Strict Off
Option Explicit On

Imports EposDatabase.cGlobalDefaults
Imports PosLink.cResources
Imports PosLink.EngineEnums
Imports CustomControl
Imports EposComms
Imports System.Windows.Forms
Imports System.Threading
Imports System.Diagnostics.Process
Imports EposDatabase
Imports SoapApis
Imports SoapApis.PelvaNixRetailReference
Imports SoapApis.UnicareLinkReference
Imports System.Collections.Generic
Imports SoapApis.EscalonReference
Imports SoapApis.MewsReference
Imports System.Linq
Imports System.Xml.Serialization

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Handles the check-room-balance key. iRetCode is never set to ResultOK here, so every later
    ''' "= ResultOK" test relies on the value a new KEYRETURN_STRUCT starts with. Any branch that
    ''' writes ResultError stops the dialog and settlement steps that follow it. A cancelled dialog
    ''' returns ResultError with empty text, which lets the caller tell a cancel apart from a
    ''' failure that carries a message.
    ''' </summary>
    Private Function CheckRoomBalance_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Reads the option flags for this function record; only eShowTran is checked below.
        Dim ThisFlag As New EposDatabase.FunctionFlags.cCheckRoomBalance(objRec)
        Dim bIsBalance As Boolean = False
        Dim bAddedRoomSettlement As Boolean = False
        ' Both text fields start empty so that a successful return carries no message.
        Dim RetStruct As New KEYRETURN_STRUCT
        RetStruct.szText = String.Empty
        RetStruct.szJournalText = String.Empty
        'Find the Room Number
        Dim RoomData As cEnterRoomResult = GetRoomDetails(objTrans, String.Empty, objCurrentClerk, 0D, objThisEcr, String.Empty)
        ' Shared line counter for the balance rows. The Calypso and TelvoLio branches reset it
        ' before use, and the Welcome branch uses its starting value.
        Dim iLineNumber As Integer
        ' If the room lookup fails, its error text and message box title go straight back, and no
        ' rooms system is contacted.
        If RoomData.m_bError Then
            RetStruct.iRetCode = eNumRetCode.ResultError
            RetStruct.szText = RoomData.m_szError
            RetStruct.szMsgBoxTitleText = RoomData.m_szMsgBoxTitleText
            Return RetStruct
        Else
            'Only show the transaction screen if we have not already got one and we are in Till operation and the setup flag is set and we have not already got an item on the transaction for this flag
            'Clear the Room Data
            If objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.enumClearRoomData) Is Nothing AndAlso ThisFlag.GetFlag(FunctionFlags.cCheckRoomBalance.Flags.eShowTran) AndAlso objTrans.PluCount(True, True) = 0 Then
                ' bIsBalance is set only when the transaction has no ClearRoomData line, the
                ' eShowTran flag is set and PluCount(True, True) is 0. In every branch it is
                ' passed to the balance form's constructor.
                bIsBalance = True
            End If

            ' Which client and request to use depends on the rooms system recorded for the room's
            ' site.
            Select Case RoomData.m_objRoomSiteDetailsRec.RoomsSystem
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RoomsCalypso
                    Dim ThisForm As New frmShowRoomsBalance(RoomData.RoomNo, bIsBalance)
                    Dim bAddedGuest As Boolean = False
                    Dim Result As SoapApis.RoomsReference.cGetRoomAccountsResult = Nothing
                    Dim SiteID As Integer = 0
                    Dim AreaID As Integer = 0
                    Dim lBookingRef As Long = 0
                    ' The Calypso client is built from the global company, location and
                    ' web-service login, not from the room site record's URL and credentials used
                    ' by the other systems.
                    Dim objPosLinkRoomRequests As cPosLinkRoomRequests = New cPosLinkRoomRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    ' SiteID and RoomNo are strings and are converted to integers for the request.
                    ' RoomNo becomes the area id, and the booking reference becomes a Long.
                    SiteID = StringToInt(RoomData.SiteID)
                    AreaID = StringToInt(RoomData.RoomNo)
                    lBookingRef = EposDatabase.cUtilities.StringToLong(RoomData.m_szBookingRef)

                    ' If GetRoomAccounts throws, Result stays Nothing, so the Else branch further
                    ' down replaces ex.Message with the client's LastException.
                    Try
                        Result = objPosLinkRoomRequests.GetRoomAccounts(SiteID, AreaID, True, lBookingRef)
                    Catch ex As Exception
                        DoAssert(ex)
                        RetStruct.iRetCode = eNumRetCode.ResultError
                        RetStruct.szText = ex.Message
                    End Try
                    ' Guests and transactions go into the form only when the service reports
                    ' ensNoError. Each transaction row gets the next line number, starting at 0.
                    If Result IsNot Nothing Then
                        If Result.m_eErrorCode = SoapApis.RoomsReference.eNumRoomStatus.ensNoError Then
                            ThisForm.AddGuest(Result.m_szGuestName, Result.m_dBalance)
                            If Result.m_arrTransactions IsNot Nothing Then
                                iLineNumber = 0
                                For Each ThisItem As SoapApis.RoomsReference.cRoomTransactionInfo In Result.m_arrTransactions
                                    ThisForm.AddBalanceItem(ThisItem.m_dtDate, ThisItem.m_iSaleType, ThisItem.m_szLocation, ThisItem.m_iTerminal, ThisItem.m_SalValue, iLineNumber, ThisItem.m_szDesc)
                                    iLineNumber += 1
                                Next
                            End If
                            bAddedGuest = True
                        Else
                            RetStruct.iRetCode = eNumRetCode.ResultError
                            RetStruct.szText = Result.m_szError
                        End If
                        ' This test is needed because the error branch above leaves the flow
                        ' inside this If. The dialog appears only when no error has been recorded
                        ' and a guest was added.
                        If RetStruct.iRetCode = eNumRetCode.ResultOK Then
                            If bAddedGuest Then
                                ThisForm.ShowDialog(m_ObjBaseForm)
                                If ThisForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                    If ThisForm.FinaliseRoom Then
                                        ' Unlike the other systems, Calypso passes the booking
                                        ' reference and balance returned by the service rather
                                        ' than 0 and a locally held opening balance.
                                        objTrans.AddRoomSettleMentBalance(objJournal, CurrencySymbolFormatted, RoomData.RoomNo, RoomData.SiteID, RoomData.m_szBookingRef, RoomData.m_iPersonID, RoomData.m_iEventModuleID, RoomData.AreaID, RoomData.m_szGuestName, RoomData.m_szFolioID, ThisForm.RoomBalance, objCurrentClerk, objThisEcr, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, Result.m_lBookingRef, Result.m_dBalance, RoomData.m_lRoomsSiteIdOffset)
                                        bAddedRoomSettlement = True
                                    End If
                                Else
                                    RetStruct.iRetCode = eNumRetCode.ResultError
                                    RetStruct.szText = String.Empty 'Just return the user has selected cancel so return this information
                                End If
                            Else
                                RetStruct.iRetCode = eNumRetCode.ResultError
                                RetStruct.szText = cUsrTxt.Txt("No Guests Found")
                            End If
                        End If
                    Else
                        RetStruct.iRetCode = eNumRetCode.ResultError
                        RetStruct.szText = objPosLinkRoomRequests.LastException
                    End If
                    ' The client and the form are disposed whatever the outcome, including after a
                    ' request that threw.
                    objPosLinkRoomRequests.Dispose()
                    objPosLinkRoomRequests = Nothing
                    ThisForm.Dispose()
                    ThisForm = Nothing
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.TelvoLio
                    Dim ThisForm As New frmShowRoomsBalance(RoomData.RoomNo, bIsBalance)
                    Dim bAddedGuest As Boolean = False
                    ' The TelvoLio client takes its URL, timeout and login from the room site
                    ' record but uses the global company and location codes.
                    Dim objLochsAndRooms As New cTelvoLioRooms(objThisEcr, gblOptions.szAppPath, RoomData.m_objRoomSiteDetailsRec.URL, RoomData.m_objRoomSiteDetailsRec.TimeOut, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, RoomData.m_objRoomSiteDetailsRec.UserName, RoomData.m_objRoomSiteDetailsRec.Password, gblOptions.objProxyDetails)

                    Dim RoomResult As TelvoLio.RoomAccount = Nothing
                    Dim iSiteId As Integer = StringToInt(RoomData.SiteID)
                    Dim iAreaId As Integer = StringToInt(RoomData.RoomNo)
                    ' The area id (room number) comes before the site id here, which is the
                    ' reverse of the Calypso call order.
                    RoomResult = objLochsAndRooms.GetRoomAccounts(iAreaId, iSiteId)

                    If RoomResult IsNot Nothing Then
                        If RoomResult.errorCode = SoapApis.TelvoLio.ErrorCode.NoError Then
                            ThisForm.AddGuest(RoomResult.guestName, RoomResult.balance)
                            If RoomResult.transactions IsNot Nothing Then
                                iLineNumber = 0
                                Dim sLine() As String
                                Dim sLineOne As String = String.Empty
                                Dim sLineTwo As String = String.Empty
                                Dim sLineThree As String = String.Empty

                                ' Each transaction arrives as one space-separated string and is
                                ' split into the three display columns that AddBalance expects.
                                For Each sLine_Renamed As String In RoomResult.transactions
                                    'Clear Detail
                                    sLineOne = String.Empty
                                    sLineTwo = String.Empty
                                    sLineThree = String.Empty
                                    Try
                                        ' Words 0 and 1 are joined with trailing spaces, word 2
                                        ' ends column one, word 3 becomes column three, and words
                                        ' 4 onward go to column two. For example, "A B C D E F"
                                        ' gives "A B C", "E F " (with a trailing space) and "D". A
                                        ' string with three words or fewer leaves columns two and
                                        ' three empty.
                                        sLine = sLine_Renamed.Split(CType(" ", Char))

                                        For iItem As Integer = 0 To sLine.Length - 1
                                            If iItem < 2 Then
                                                sLineOne &= sLine(iItem) & " "
                                            ElseIf iItem = 2 Then
                                                sLineOne &= sLine(iItem)
                                            ElseIf iItem = 3 Then
                                                sLineThree = sLine(iItem)
                                            Else
                                                sLineTwo &= sLine(iItem) & " "
                                            End If

                                        Next
                                    Catch ex As Exception
                                        DoAssert(ex)
                                    End Try
                                    ' A row is still added if splitting threw, using whatever
                                    ' columns were built before the exception.
                                    ThisForm.AddBalance(sLineOne, sLineTwo, sLineThree, iLineNumber)
                                    iLineNumber += 1
                                Next
                            End If
                            bAddedGuest = True
                        Else
                            RetStruct.iRetCode = eNumRetCode.ResultError
                            RetStruct.szText = RoomResult.errorDescription
                        End If
                        If RetStruct.iRetCode = eNumRetCode.ResultOK Then
                            If bAddedGuest Then
                                ThisForm.ShowDialog(m_ObjBaseForm)
                                If ThisForm.DialogResult = DialogResult.OK Then
                                    If ThisForm.FinaliseRoom Then
                                        ' TelvoLio passes 0 as the booking reference and the
                                        ' balance from the service response.
                                        objTrans.AddRoomSettleMentBalance(objJournal, CurrencySymbolFormatted, RoomData.RoomNo, RoomData.SiteID, RoomData.m_szBookingRef, RoomData.m_iPersonID, RoomData.m_iEventModuleID, RoomData.AreaID, RoomData.m_szGuestName, RoomData.m_szFolioID, ThisForm.RoomBalance, objCurrentClerk, objThisEcr, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, 0, RoomResult.balance, RoomData.m_lRoomsSiteIdOffset)
                                        bAddedRoomSettlement = True
                                    End If
                                Else
                                    RetStruct.iRetCode = eNumRetCode.ResultError
                                    RetStruct.szText = String.Empty 'Just return the user has selected cancel so return this information
                                End If
                            Else
                                RetStruct.iRetCode = eNumRetCode.ResultError
                                RetStruct.szText = cUsrTxt.Txt("No Guests Found")
                            End If
                        End If
                    Else
                        RetStruct.iRetCode = eNumRetCode.ResultError
                        RetStruct.szText = objLochsAndRooms.LastException
                    End If
                    ThisForm.Dispose()
                    ThisForm = Nothing
                    objLochsAndRooms.Dispose()
                    objLochsAndRooms = Nothing
                ' Innkeeper, Fias, AccuRate and CafeX are rejected at once with a translated "Not
                ' Supported" message.
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.Innkeeper
                    RetStruct.iRetCode = eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.Txt("Not Supported")
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.Fias
                    RetStruct.iRetCode = eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.Txt("Not Supported")
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.Welcome
                    ' The Welcome client takes the two room-comms logging flags from global
                    ' options, along with the site id and location code.
                    Dim objWelcome As New cWelcomeSystemsRooms(objThisEcr, gblOptions.szAppPath, RoomData.m_objRoomSiteDetailsRec.URL, RoomData.m_objRoomSiteDetailsRec.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogRoomsComms), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogRoomsCommsDetail), RoomData.m_objRoomSiteDetailsRec.UserName, RoomData.m_objRoomSiteDetailsRec.Password, RoomData.SiteID, cGlobalOptions.GetOption.LocationCode)
                    ' All account requests depend on a successful Logon. A failed logon returns
                    ' only the generic "Unknown Error" text, not the logon's own error.
                    Dim objLogonRes As cWelcomeSystemsRooms.cLogonResult = objWelcome.Logon()
                    If objLogonRes.m_bError = False Then
                        ' -1 is passed as the second argument to GetRoomAccounts, in place of a
                        ' specific value.
                        Dim Result As cWelcomeSystemsRooms.cGetRoomAccountsResult = objWelcome.GetRoomAccounts(RoomData.RoomNo, -1)
                        If Result.m_bError Then
                            RetStruct.iRetCode = eNumRetCode.ResultError
                            RetStruct.szText = Result.m_szError
                        Else
                            If Result.m_arrRoomInfo IsNot Nothing Then
                                Dim sData As String = RoomData.RoomNo
                                Dim iLen As Integer = sData.Length
                                Dim bAddedGuest As Boolean = False
                                Dim ThisForm As New frmShowRoomsBalance(RoomData.RoomNo, bIsBalance)
                                ' One room can hold several guests. Each guest is added with the
                                ' room's balance, and each room adds one "Balance" row dated now.
                                For Each Room As cWelcomeSystemsRooms.cRoomInfo In Result.m_arrRoomInfo
                                    'Add the Name (Will be the room balance Record)
                                    If Room.m_arrGuests IsNot Nothing AndAlso Room.m_arrGuests.Length > 0 Then
                                        For Each Guest As cWelcomeSystemsRooms.cGuestInfo In Room.m_arrGuests
                                            ' A room with no guests still adds its balance row,
                                            ' but bAddedGuest stays False for it. If no room has
                                            ' guests, the result is "No Guests Found".
                                            ThisForm.AddGuest(Guest.m_szName, Room.m_dBalance)
                                            bAddedGuest = True
                                        Next
                                    End If
                                    ' iLineNumber is 0 here because it is declared without a value
                                    ' and only the Calypso and TelvoLio cases reset it.
                                    ThisForm.AddBalanceItem(Date.Now, 0, "", 0, Room.m_dBalance, iLineNumber, "Balance")
                                    iLineNumber += 1
                                Next
                                If bAddedGuest Then
                                    ThisForm.ShowDialog(m_ObjBaseForm)
                                    If ThisForm.DialogResult = DialogResult.OK Then
                                        If ThisForm.FinaliseRoom Then
                                            ' Welcome passes the opening balance that
                                            ' GetRoomDetails recorded, not a balance from this
                                            ' request.
                                            objTrans.AddRoomSettleMentBalance(objJournal, CurrencySymbolFormatted, RoomData.RoomNo, RoomData.SiteID, RoomData.m_szBookingRef, RoomData.m_iPersonID, RoomData.m_iEventModuleID, RoomData.AreaID, RoomData.m_szGuestName, RoomData.m_szFolioID, ThisForm.RoomBalance, objCurrentClerk, objThisEcr, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, 0, RoomData.m_dOpeningBalance, RoomData.m_lRoomsSiteIdOffset)
                                            bAddedRoomSettlement = True
                                        End If
                                    Else
                                        RetStruct.iRetCode = eNumRetCode.ResultError
                                        RetStruct.szText = String.Empty 'Just return the user has selected cancel so return this information
                                    End If
                                Else
                                    RetStruct.iRetCode = eNumRetCode.ResultError
                                    RetStruct.szText = cUsrTxt.Txt("No Guests Found")
                                End If
                                ThisForm.Dispose()
                                ThisForm = Nothing
                            Else
                                RetStruct.iRetCode = eNumRetCode.ResultError
                                ' This message is not passed through cUsrTxt.Txt, unlike the other
                                ' user-facing texts in this method.
                                RetStruct.szText = "No Guests"
                            End If
                        End If
                    Else
                        RetStruct.iRetCode = eNumRetCode.ResultError
                        RetStruct.szText = cUsrTxt.Txt("Unknown Error")
                    End If
                    objWelcome.Dispose()
                    objWelcome = Nothing
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RezLynx
                    ' The session id starts empty. It is passed to RezLynxLogin and then reused by
                    ' the balance request and by every logoff call.
                    Dim szSessionID As String = New String(CType(String.Empty, Char()))
                    Dim oResponse As New cRezlynxSoapRequests.cResponse
                    Dim oBalance As cRezlynxSoapRequests.cpmsbkg_RoomFolioItemsAndBalance = Nothing
                    Dim ThisRez As New cRezlynx(objThisEcr, gblOptions.szAppPath, RoomData.m_objRoomSiteDetailsRec.URL, RoomData.m_objRoomSiteDetailsRec.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogRoomsComms), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogRoomsCommsDetail))

                    Dim ThisForm As New frmShowRoomsBalance(RoomData.RoomNo, bIsBalance)
                    Dim bAddedGuest As Boolean = False
                    ' The stage drives a small state machine: log on, fetch the folio balance,
                    ' then log off. Each pass of the loop runs one stage.
                    Dim eCommsStage As eRoomsCommsStageGetNames
                    eCommsStage = eRoomsCommsStageGetNames.eLogon
                    ' The loop keeps going only while the latest response reports ExceptionCode 0.
                    ' A failed stage also leaves through Exit While after a logoff attempt.
                    While oResponse.ExceptionCode = 0
                        Select Case eCommsStage
                            Case eRoomsCommsStageGetNames.eLogon
                                'Get the Session ID
                                oResponse = RezLynxLogin(ThisRez, RoomData.SiteID, RoomData.AreaID, RoomData.m_objRoomSiteDetailsRec.UserName, RoomData.m_objRoomSiteDetailsRec.Password, szSessionID)
                            Case eRoomsCommsStageGetNames.eGetnames
                                ' The folio id is converted from string to integer for the
                                ' request.
                                oResponse = ThisRez.GetRoomBalance(szSessionID, RoomData.RoomNo, EposDatabase.cUtilities.StringToInt(RoomData.m_szFolioID), oBalance)
                                If oResponse.ExceptionCode = 0 AndAlso oBalance IsNot Nothing Then
                                    ' The fetched balance overwrites RoomData.m_dOpeningBalance,
                                    ' so the later AddRoomSettleMentBalance call sends the live
                                    ' RezLynx balance.
                                    RoomData.m_dOpeningBalance = oBalance.Balance
                                    ThisForm.AddGuest(RoomData.m_szGuestName, oBalance.Balance)
                                    If oBalance.Items IsNot Nothing Then
                                        'Add the items
                                        Dim iLine As Integer = 0
                                        For Each oItem As cRezlynxSoapRequests.cpmsbkg_RoomFolioItemsAndBalance_Item In oBalance.Items
                                            If oItem IsNot Nothing Then
                                                ' Null entries in the item list are skipped without
                                                ' using up a line number. Each row shows the
                                                ' formatted date, the description and the formatted
                                                ' gross total.
                                                ThisForm.AddBalance(EposDatabase.cUtilities.FormatDateString(oItem.dtForDate, True, "/"), oItem.strDescription, FormatVal(oItem.cGrossTotal), iLine)
                                                iLine += 1
                                            End If
                                        Next
                                    End If
                                    bAddedGuest = True
                                End If
                            Case eRoomsCommsStageGetNames.eLogoff
                                'Logoff on this case so must be finished
                                oResponse = RezLynxLogOff(szSessionID, ThisRez)
                                ' A completed logoff jumps past the error handling below, so the
                                ' logoff response's code is never checked.
                                GoTo toExit
                        End Select
                        ' On success the stage advances to the next enum value, so eLogon,
                        ' eGetnames and eLogoff must stay numbered in that order. If the balance
                        ' call succeeds but returns no balance, the stage still advances and no
                        ' guest is added.
                        If RetStruct.iRetCode = eNumRetCode.ResultOK Then
                            If oResponse.ExceptionCode = 0 Then
                                eCommsStage += 1
                            Else
                                If oResponse IsNot Nothing Then
                                    RetStruct.szText = oResponse.ExceptionDescription
                                Else
                                    RetStruct.szText = cUsrTxt.Txt("Unknown Error")
                                End If
                                RetStruct.szMsgBoxTitleText = cUsrTxt.Txt("RezLynx Error")
                                RetStruct.iRetCode = eNumRetCode.ResultError
                                ' A failed stage still attempts a logoff so the session is closed.
                                ' The error text and title set just above are kept, because the
                                ' logoff result is not checked.
                                oResponse = RezLynxLogOff(szSessionID, ThisRez)
                                Exit While
                            End If
                        Else
                            'Hit an error. Try and logoff
                            'And exit
                            oResponse = RezLynxLogOff(szSessionID, ThisRez)
                            Exit While
                        End If
                    End While
' Every exit from the loop, including the GoTo after logoff, ends here so that the client is
' disposed before the form is shown.
toExit:
                    ThisRez.Dispose()
                    ThisRez = Nothing
                    ' Declining the dialog returns ResultError with empty text. OK without
                    ' FinaliseRoom returns with no settlement line and no payment screen.
                    If RetStruct.iRetCode = eNumRetCode.ResultOK Then
                        If bAddedGuest Then
                            ThisForm.ShowDialog(m_ObjBaseForm)
                            If ThisForm.DialogResult = DialogResult.OK Then
                                If ThisForm.FinaliseRoom Then
                                    ' RezLynx passes 0 as the booking reference. The opening
                                    ' balance is the value copied from the folio response during
                                    ' the eGetnames stage.
                                    objTrans.AddRoomSettleMentBalance(objJournal, CurrencySymbolFormatted, RoomData.RoomNo, RoomData.SiteID, RoomData.m_szBookingRef, RoomData.m_iPersonID, RoomData.m_iEventModuleID, RoomData.AreaID, RoomData.m_szGuestName, RoomData.m_szFolioID, ThisForm.RoomBalance, objCurrentClerk, objThisEcr, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, 0, RoomData.m_dOpeningBalance, RoomData.m_lRoomsSiteIdOffset)
                                    bAddedRoomSettlement = True
                                End If
                            Else
                                RetStruct.iRetCode = eNumRetCode.ResultError
                                RetStruct.szText = String.Empty 'Just return the user has selected cancel so return this information
                            End If
                        Else
                            RetStruct.iRetCode = eNumRetCode.ResultError
                            RetStruct.szText = cUsrTxt.Txt("No Guests Found")
                        End If
                    End If
                    ThisForm.Dispose()
                    ThisForm = Nothing

                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.AccuRate
                    RetStruct.iRetCode = eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.Txt("Not Supported")
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.CafeX
                    RetStruct.iRetCode = eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.Txt("Not Supported")
                ' Hrs has no handling, so the result keeps its starting code and empty text, and
                ' no settlement line is added.
                Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.Hrs
                ' Any system value not listed above is treated as a configuration error.
                Case Else
                    RetStruct.iRetCode = eNumRetCode.ResultError
                    RetStruct.szText = cUsrTxt.Txt("Invalid Room System Configured")
            End Select
            ' The payment screen opens only after a settlement line has been added, which needs an
            ' OK dialog with FinaliseRoom set.
            If bAddedRoomSettlement Then
                ShowPaymentScreen(objTrans)
            End If
        End If
        Return RetStruct
    End Function

    ''' <summary>
    ''' Gives every posting item that has no posting code the first charge code configured for the
    ''' site. Media sales lines get the first media code, and all other line types get the first POS
    ''' code. Items that already have a code are left alone. If the matching code list is empty, the
    ''' item keeps its blank code. Every element of arrPostingItems must convert to
    ''' cRoomSummaryItems.
    ''' </summary>
    Private Sub InitDefaultCodes(ByVal szAppPath As String, ByVal lSiteId As Long, ByRef arrPostingItems As Collection)
        Dim objPostCodes As New cRoomSiteChargeCodes
        ' The code lists are fetched even when there are no items, and only the first entry of
        ' each is used. For example, media codes [M1, M2] mean any media line without a code gets
        ' M1.
        Dim RezMediaCodes As List(Of cRoomSiteChargeCodesRec) = objPostCodes.GetCodes(lSiteId, cRoomSiteChargeCodes.enumCodeType.MediaCodes)
        Dim RezItemCodes As List(Of cRoomSiteChargeCodesRec) = objPostCodes.GetCodes(lSiteId, cRoomSiteChargeCodes.enumCodeType.PosCodes)
        Dim FirstMediaCode As cRoomSiteChargeCodesRec = Nothing
        Dim FirstPosCode As cRoomSiteChargeCodesRec = Nothing
        If RezMediaCodes IsNot Nothing AndAlso RezMediaCodes.Count >= 1 Then
            FirstMediaCode = RezMediaCodes.Item(0)
        End If
        If RezItemCodes IsNot Nothing AndAlso RezItemCodes.Count >= 1 Then
            FirstPosCode = RezItemCodes.Item(0)
        End If
        If arrPostingItems IsNot Nothing Then
            If arrPostingItems.Count() > 0 Then
                ' The items are changed in place through SetPostingCode, so the caller's
                ' collection reflects the new codes without being replaced.
                For Each Item As cRoomSummaryItems In arrPostingItems
                    If String.IsNullOrEmpty(Item.PostingCode) Then
                        'Get the first posting item
                        If Item.LineType = cTransItem.eLineTypes.MediaSalesItem Then
                            If FirstMediaCode IsNot Nothing Then
                                cLog.Log(szAppPath, cLog.eLogType.ErrorsOnly, "Setting First Code for Media as No Posting Code Set For " & Item.Description)
                                ' Each substitution is written to the errors-only log with the
                                ' item's description, so blank codes that were filled by default
                                ' can be traced.
                                Item.SetPostingCode(FirstMediaCode.RezChargeCode)
                            End If
                        Else
                            If FirstPosCode IsNot Nothing Then
                                cLog.Log(szAppPath, cLog.eLogType.ErrorsOnly, "Setting First Code For Item as No Posting Code Set For " & Item.Description)
                                Item.SetPostingCode(FirstPosCode.RezChargeCode)
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

End Class
