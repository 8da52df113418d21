' Wraps a SOAP client for a hotel property system, so the till can read room reservations, post
' charges to a room, and fetch charge codes and transactions. Each public call first runs
' SetupService, which creates the shared m_objService if needed and re-applies the URL, timeout,
' proxy, keep-alive and chunking settings. The call then builds a request, sends it, writes the
' request and response XML to the log through LogPackets, and passes the response items to
' DecodeItems. The result classes carry an error flag and text for the caller to check. The
' constructor must supply the terminal record, because the request builders read
' m_objThisEcr.EcrNo without a null check. Dispose releases the client.
Option Strict Off
Option Explicit On

Imports EposDatabase.cCASIOConstants
Imports SoapApis.WelcomeSystemsReference

''' <summary>
''' Builds on cSoapServiceBase for the connection settings the constructor fills in (URL,
''' WebServiceTimeout, UserName, LocationCode and the rest), for m_objProxy, and for LastException
''' and HandleException. It implements IDisposable so that the SOAP client it creates can be
''' released.
''' </summary>
Public Class cWelcomeSystemsRooms
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Created on the first successful SetupService call and reused by every later call.
    ''' SetupService sets its URL and transport settings again each time. CloseService disposes it
    ''' and sets it back to Nothing, so the next SetupService builds a new one.
    ''' </summary>
    Private m_objService As SoapApis.SoapApis.cWelcomeSystemsSoapRequests = Nothing
    ''' <summary>
    ''' The terminal record passed to the constructor. EcrNo is sent as the POS terminal ID, the
    ''' revenue-center terminal ID and the GetTransaction revenue-center reference, and Description
    ''' becomes the revenue-center description.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szRoomsSiteID As String

    ''' <summary>
    ''' Returns m_bResult True with an empty m_szError when the client exists and has a usable URL.
    ''' Otherwise it returns False with a localized "Web Service Error" heading, a newline and
    ''' LastException. Every public request method calls it first and sends nothing when it fails.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult
        Dim objResults As New cSetupServiceResult

        objResults.m_bResult = True
        objResults.m_szError = String.Empty

        ' Runs before any step below that records LastException.
        Call ClearExceptions()

        ' The client is built only once. If its constructor throws, m_objService stays Nothing,
        ' the configuration block below is skipped, and the result is False.
        If m_objService Is Nothing Then
            Try
                m_objService = New SoapApis.SoapApis.cWelcomeSystemsSoapRequests()
            Catch ex As Exception
                LastException = ex.Message
                objResults.m_bResult = False
            End Try
        End If

        If Not m_objService Is Nothing Then
            ' URL must not be Nothing, because its Length is read directly. A value of five
            ' characters or fewer, such as "http", is rejected without touching the client.
            If URL.Length > 5 Then

                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message
                    objResults.m_bResult = False
                End Try

                ' Timeout and transport options are applied only when the URL assignment did not
                ' throw.
                If objResults.m_bResult Then
                    ' Multiplies WebServiceTimeout by 1000, so a setting of 30 becomes 30000 on
                    ' the client. The setting is therefore held in seconds and the client timeout
                    ' in milliseconds.
                    m_objService.Timeout = WebServiceTimeout * 1000

                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResults.m_bResult = False
            End If
        End If

        ' Either failure path reaches here. A short URL, for example, produces the heading, a
        ' newline, then "Invalid WebService URL Setup".
        If Not objResults.m_bResult Then
            objResults.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException
        End If

        Return objResults
    End Function

    ''' <summary>
    ''' Result shape used by Logon: an error flag, error text and decoded response items.
    ''' </summary>
    Public Class cLogonResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objItems As New cResponseItems()
    End Class

    ''' <summary>
    ''' Returns a new cLogonResult with m_bError False and an empty m_szError. It neither calls
    ''' SetupService nor sends a request.
    ''' </summary>
    Public Function Logon() As cLogonResult
        Dim objResult As New cLogonResult()

        Return objResult
    End Function

    ''' <summary>
    ''' One entry produced by GetRoomChargeCodes. The description and ISO code come from the first
    ''' Name entry of a menu item or tender, and m_szRef holds that definition's idRef.
    ''' </summary>
    Public Class cChargeCodeRec
        Public m_szISOCode As String
        Public m_szRef As String
        Public m_szDescription As String


        ''' <summary>
        ''' GetRoomChargeCodes sets eItem for menu item definitions and eMedia for tender
        ''' definitions. eUnknown is the value a new record holds until then.
        ''' </summary>
        Public Enum eChargeType
            eUnknown
            eItem
            eMedia
        End Enum
        Public m_eType As eChargeType
    End Class

    ''' <summary>
    ''' m_arrChargeCodes stays Nothing when the call fails or no definition has a name, so callers
    ''' must check for Nothing before reading its Length.
    ''' </summary>
    Public Class cGetChargeCodesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrChargeCodes() As cChargeCodeRec
    End Class

    ''' <summary>
    ''' One display name, built by AddGuest from a profile name.
    ''' </summary>
    Public Class cGuestInfo
        Public m_szName As String
    End Class

    ''' <summary>
    ''' One room found by GetRoomAccounts. The room number and type come from the first room type of
    ''' a room stay. m_dBalance comes from the reservation's extension data, so every room taken
    ''' from the same reservation shows the same balance.
    ''' </summary>
    Public Class cRoomInfo
        Public m_szRoomNo As String
        Public m_szRoomTypeCode As String
        Public m_szFolio As String
        Public m_szRoomType As String

        Public m_dBalance As Decimal

        ''' <summary>
        ''' Nothing until AddGuest sees its first PersonName. After that it grows by one element per
        ''' name.
        ''' </summary>
        Public m_arrGuests() As cGuestInfo


        ''' <summary>
        ''' Stores szFolio on every call, even when objCustomer is Nothing, so after several calls
        ''' the room keeps the folio from the last one. It appends one cGuestInfo for each
        ''' PersonName on the customer.
        ''' </summary>
        Public Sub AddGuest(ByVal objCustomer As CustomerType, ByVal szFolio As String)
            m_szFolio = szFolio
            If Not objCustomer Is Nothing Then
                If Not objCustomer.PersonName Is Nothing Then
                    For Each objName As PersonNameType In objCustomer.PersonName
                        ' iPos is the next free index. With two guests already stored it is 2, and
                        ' the ReDim below grows the array to three elements without losing the
                        ' first two.
                        Dim iPos As Integer

                        If m_arrGuests Is Nothing Then
                            iPos = 0
                        Else
                            iPos = m_arrGuests.Length
                        End If

                        Dim szNamePrefix As String = String.Empty
                        Dim szGivenName As String = String.Empty

                        ' NamePrefix and GivenName may be Nothing or empty arrays. Indexing them
                        ' would throw, so the exception is swallowed and the part stays empty
                        ' while the rest of the name is still built.
                        Try
                            szNamePrefix = objName.NamePrefix(0)
                        Catch ex As Exception
                        End Try

                        Try
                            szGivenName = objName.GivenName(0)
                        Catch ex As Exception
                        End Try

                        ReDim Preserve m_arrGuests(iPos)
                        m_arrGuests(iPos) = New cGuestInfo()
                        ' The name is assembled by cUtilities.MakeName from the prefix, given name
                        ' and Surname. Surname is passed as is, without the guard used for the
                        ' other two parts.
                        m_arrGuests(iPos).m_szName = EposDatabase.cUtilities.MakeName(0, szNamePrefix, szGivenName, objName.Surname)
                    Next
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' m_arrRoomInfo gets one entry for each room stay that has room types. Guests are attached to
    ''' the last entry added for their reservation. It stays Nothing when nothing matches.
    ''' </summary>
    Public Class cGetRoomAccountsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objItems As New cResponseItems()

        Public m_arrRoomInfo() As cRoomInfo
    End Class

    ''' <summary>
    ''' Filled in by GetTransaction. Only the error flag and text are set there.
    ''' </summary>
    Public Class cGetTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objItems As New cResponseItems()
    End Class

    ''' <summary>
    ''' Copies Code and Status of one error from an ErrorsType response item. Status is stored as
    ''' the description.
    ''' </summary>
    Public Class cError
        Public m_szCode As String
        Public m_szDescription As String
    End Class

    ''' <summary>
    ''' Summary that DecodeItems builds from a response's Items array: an overall response code, the
    ''' accumulated errors, and the reservations list if one was returned.
    ''' </summary>
    Public Class cResponseItems
        ''' <summary>
        ''' eNone stays in place until an ErrorsType or SuccessType item is seen. Each later item of
        ''' either kind overwrites the earlier value, so the last one in the array decides.
        ''' </summary>
        Public Enum eResponseCode
            eNone
            eError
            eSucess
        End Enum

        Public m_eResponse As eResponseCode

        Public m_arrErrors() As cError
        ''' <summary>
        ''' Set only when the response contains an OTA_ResRetrieveRSReservationsList.
        ''' GetRoomAccounts reads it to build its room list.
        ''' </summary>
        Public m_objResList As OTA_ResRetrieveRSReservationsList
    End Class

    ''' <summary>
    ''' Sorts response items by their runtime type. ErrorsType marks the result as an error, sets
    ''' bError and appends every contained error. SuccessType marks success. A reservations list is
    ''' stored. Other item types are ignored. bError is only ever set to True here, never cleared,
    ''' so a flag the caller set from an exception survives. objRes must not be Nothing whenever
    ''' arrItems holds any of these types.
    ''' </summary>
    Private Sub DecodeItems(ByRef objRes As cResponseItems, ByVal arrItems() As Object, ByRef bError As Boolean, ByRef szError As String)
        ' Normalizes szError to an empty string so the Length tests below can run.
        If szError Is Nothing Then
            szError = String.Empty
        End If

        If Not arrItems Is Nothing Then
            Dim iPos As Integer = -1
            For Each obItem As Object In arrItems

                If TypeOf (obItem) Is ErrorsType Then
                    Dim objErrors As ErrorsType
                    objErrors = CType(obItem, ErrorsType)

                    objRes.m_eResponse = cResponseItems.eResponseCode.eError
                    bError = True

                    If Not objErrors.Error Is Nothing Then
                        ' Each error is appended by growing m_arrErrors by one, so errors from
                        ' several ErrorsType items all collect in the same array.
                        For iParam As Integer = 0 To objErrors.Error.Length - 1
                            If objRes.m_arrErrors Is Nothing Then
                                iPos = 0
                            Else
                                iPos = objRes.m_arrErrors.Length
                            End If
                            ReDim Preserve objRes.m_arrErrors(iPos)

                            objRes.m_arrErrors(iPos) = New cError()
                            objRes.m_arrErrors(iPos).m_szCode = objErrors.Error(iParam).Code
                            objRes.m_arrErrors(iPos).m_szDescription = objErrors.Error(iParam).Status

                            ' szError is only filled while it is still empty, so text the caller
                            ' already placed there, such as an exception message, is kept. Within
                            ' an error, Value is preferred over Status. For errors [Status "A"]
                            ' and [Value "B"], szError ends up "A", because the first error fills
                            ' it.
                            If Not objErrors.Error(iParam).Value Is Nothing AndAlso szError.Length = 0 Then
                                szError = objErrors.Error(iParam).Value
                            End If

                            If Not objErrors.Error(iParam).Status Is Nothing AndAlso szError.Length = 0 Then
                                szError = objErrors.Error(iParam).Status
                            End If
                        Next
                    End If
                    iPos = 1
                End If

                If TypeOf (obItem) Is SuccessType Then
                    objRes.m_eResponse = cResponseItems.eResponseCode.eSucess

                    iPos = 1
                End If

                If TypeOf (obItem) Is OTA_ResRetrieveRSReservationsList Then
                    objRes.m_objResList = CType(obItem, OTA_ResRetrieveRSReservationsList)
                    iPos = 1
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Sends a new, empty OTA_PingRQ and returns the raw response. It returns Nothing when setup
    ''' fails or when the call throws; in that case the exception has already gone to
    ''' HandleException.
    ''' </summary>
    Public Function CheckReadiness(ByVal iRoomNo As Integer, ByVal iSiteID As Integer) As OTA_PingRS
        Dim objResponse As OTA_PingRS = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()


        Dim objCheckReadiness As OTA_PingRQ = New OTA_PingRQ()
        If objSetupResult.m_bResult Then

            Try
                objResponse = m_objService.CheckReadiness(objCheckReadiness)
            Catch ex As Exception
                HandleException(ex, 6872)
            End Try

        End If
        Return objResponse
    End Function

    ''' <summary>
    ''' One line to post. m_szCode becomes the PMS revenue code and, in grouped posting, the
    ''' grouping key. m_szRevenueCodeDesription becomes the group's description, and m_szDescription
    ''' is the line's own description.
    ''' </summary>
    Public Class cPostingItem
        Public m_szCode As String
        Public m_szRevenueCodeDesription As String
        Public m_szDescription As String
        Public m_dValue As Decimal
        Public m_szCurrencyCode As String
    End Class

    ''' <summary>
    ''' Builds an HTNG charge posting against room szRoomNo and folio szFolioID in which each item
    ''' becomes a Tenders entry rather than a revenue detail. The request is always built, but it is
    ''' sent with PostCharge only if SetupService succeeded. Exception text and any error the
    ''' response reports both end up in the returned result.
    ''' </summary>
    Public Function AddRoomSettleMent(ByVal szRoomNo As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal dtDate As Date, ByVal dValue As Decimal, ByVal lTableNo As Long, ByVal lCovers As Long, ByVal arrItems() As cPostingItem, _
                        ByVal szFolioID As String, ByVal szCurrencyCode As String, ByVal szSiteID As String) As cPostToRoomResult
        Dim objRes As New cPostToRoomResult()
        Dim objResponse As HTNG_ChargePostingRS = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()

        Dim OTA_ChargePostingRQ As New HTNG_ChargePostingRQ()
        OTA_ChargePostingRQ.Posting = New HTNG_ChargePostingRQPosting()
        ' EchoToken and Posting.ID are new GUIDs on each call, so sending again counts as a
        ' separate request, not a repeat of the earlier one.
        OTA_ChargePostingRQ.EchoToken = Guid.NewGuid().ToString()
        OTA_ChargePostingRQ.TimeStamp = Date.Now
        OTA_ChargePostingRQ.Target = HTNG_RequestBaseTypeTarget.Production
        OTA_ChargePostingRQ.Version = 1

        '' This section actually can be last as subroutine for the XML handling, decode etc...
        OTA_ChargePostingRQ.POS = New SourceType(0) {}
        ' A single POS source that identifies this terminal by EcrNo and the requestor by
        ' UserName, with type "1".
        OTA_ChargePostingRQ.POS(0) = New SourceType()
        OTA_ChargePostingRQ.POS(0).TerminalID = m_objThisEcr.EcrNo
        OTA_ChargePostingRQ.POS(0).RequestorID = New SourceTypeRequestorID()
        OTA_ChargePostingRQ.POS(0).RequestorID.ID = UserName
        OTA_ChargePostingRQ.POS(0).RequestorID.Type = "1"

        OTA_ChargePostingRQ.Posting = New HTNG_ChargePostingRQPosting()
        OTA_ChargePostingRQ.Posting.ID = Guid.NewGuid().ToString()
        OTA_ChargePostingRQ.Posting.Void = False

        OTA_ChargePostingRQ.PropertyInfo = New HTNG_RequestBaseTypePropertyInfo()
        ' LocationCode is sent as the hotel code, with "POS" as its context.
        OTA_ChargePostingRQ.PropertyInfo.HotelCode = LocationCode
        OTA_ChargePostingRQ.PropertyInfo.HotelCodeContext = "POS"



        OTA_ChargePostingRQ.Posting.RevenueCenter = New HTNG_ChargePostingRQPostingRevenueCenter()
        OTA_ChargePostingRQ.Posting.RevenueCenter.Terminal = New HTNG_ChargePostingRQPostingRevenueCenterTerminal()
        OTA_ChargePostingRQ.Posting.RevenueCenter.Terminal.ID = m_objThisEcr.EcrNo
        OTA_ChargePostingRQ.Posting.RevenueCenter.Description = m_objThisEcr.Description

        ' Cashier details are added only when a clerk is given. The clerk is passed ByRef but is
        ' not reassigned here.
        If Not objCurrentClerk Is Nothing Then
            OTA_ChargePostingRQ.Posting.CashierInfo = New EmployeeInfoType
            OTA_ChargePostingRQ.Posting.CashierInfo.EmployeeId = objCurrentClerk.ClerkID
            OTA_ChargePostingRQ.Posting.CashierInfo.EmployeeTitle = objCurrentClerk.Description
        End If

        OTA_ChargePostingRQ.Posting.Transaction = New HTNG_ChargePostingRQPostingTransaction()
        ' Table and covers are set only when positive. A value of zero or below leaves the field
        ' at its default.
        If lTableNo > 0 Then
            OTA_ChargePostingRQ.Posting.Transaction.Table = lTableNo
        End If
        If lCovers > 0 Then
            OTA_ChargePostingRQ.Posting.Transaction.Covers = lCovers
        End If

        If Not arrItems Is Nothing Then
            For Each objItem As cPostingItem In arrItems
                Dim iPos As Integer

                ' Tenders starts as Nothing, so the first item goes at index 0 and each later one
                ' at the current length. The array grows by one per item in arrItems order.
                If OTA_ChargePostingRQ.Posting.Transaction.Tenders Is Nothing Then
                    iPos = 0
                Else
                    iPos = OTA_ChargePostingRQ.Posting.Transaction.Tenders.Length
                End If
                ReDim Preserve OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos)
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos) = New HTNG_RevenueDetailType
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).Amount = objItem.m_dValue
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).AmountSpecified = True
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).CurrencyCode = objItem.m_szCurrencyCode
                ' DecimalPlaces declares two-digit precision. Amount is the item's Decimal value,
                ' passed unchanged.
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).DecimalPlaces = 2
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).Description = objItem.m_szDescription
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).GuestViewable = True
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).TransactionDate = dtDate
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).TransactionTime = dtDate
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).PMSRevenueCode = objItem.m_szCode
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).TransactionDateSpecified = True
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).TransactionTimeSpecified = True
                ' Each tender carries a single folio ID and a "Room" account whose ID is the room
                ' number.
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).FolioIDs = New String(0) {}
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).FolioIDs(0) = szFolioID
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).Account = New UniqueID_Type()
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).Account.ID = szRoomNo
                OTA_ChargePostingRQ.Posting.Transaction.Tenders(iPos).Account.Type = "Room"
            Next

        End If
        ' The total is dValue exactly as the caller passes it; it is not summed from arrItems
        ' here.
        OTA_ChargePostingRQ.Posting.TotalPostingAmount = New HTNG_ChargePostingRQPostingTotalPostingAmount()
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.DecimalPlaces = 2
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.CurrencyCode = szCurrencyCode
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.Amount = dValue


        ' When setup failed, nothing is sent, and the setup error text becomes the result's error.
        If objSetupResult.m_bResult Then
            Try
                objResponse = m_objService.PostCharge(OTA_ChargePostingRQ)
            Catch ex As Exception
                ' The failure is recorded in the result before HandleException runs. objResponse
                ' then stays Nothing, so no decoding follows.
                objRes.m_bError = True
                objRes.m_szError = ex.Message
                HandleException(ex, 6888)
            End Try

            ' Logs whatever request and response XML the client holds after the attempt, whether
            ' it succeeded or threw, under the "PostToRoom" tag.
            LogPackets("PostToRoom")

            ' Response errors are merged into the same m_bError and m_szError, and the decoded
            ' items go into m_objItems.
            If Not objResponse Is Nothing Then
                DecodeItems(objRes.m_objItems, objResponse.Items, objRes.m_bError, objRes.m_szError)

            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objSetupResult.m_szError

        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Sends the same posting envelope as AddRoomSettleMent, but the items go into RevenueDetails.
    ''' When bPostGrouped is True, items that share a revenue code are merged into one detail that
    ''' lists the original items as sub-items. Otherwise each item becomes its own detail, in array
    ''' order.
    ''' </summary>
    Public Function PostToRoom(ByVal szRoomNo As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal dtDate As Date, ByVal dValue As Decimal, ByVal lTableNo As Long, ByVal lCovers As Long, ByVal arrItems() As cPostingItem, _
                        ByVal szFolioID As String, ByVal szCurrencyCode As String, ByVal szSiteID As String, ByVal bPostGrouped As Boolean) As cPostToRoomResult
        Dim objRes As New cPostToRoomResult()
        Dim objResponse As HTNG_ChargePostingRS = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()

        Dim OTA_ChargePostingRQ As New HTNG_ChargePostingRQ()
        OTA_ChargePostingRQ.Posting = New HTNG_ChargePostingRQPosting()
        OTA_ChargePostingRQ.EchoToken = Guid.NewGuid().ToString()
        OTA_ChargePostingRQ.TimeStamp = Date.Now
        OTA_ChargePostingRQ.Target = HTNG_RequestBaseTypeTarget.Production
        OTA_ChargePostingRQ.Version = 1

        '' This section actually can be last as subroutine for the XML handling, decode etc...
        OTA_ChargePostingRQ.POS = New SourceType(0) {}
        OTA_ChargePostingRQ.POS(0) = New SourceType()
        OTA_ChargePostingRQ.POS(0).TerminalID = m_objThisEcr.EcrNo
        OTA_ChargePostingRQ.POS(0).RequestorID = New SourceTypeRequestorID()
        OTA_ChargePostingRQ.POS(0).RequestorID.ID = UserName
        OTA_ChargePostingRQ.POS(0).RequestorID.Type = "1"

        OTA_ChargePostingRQ.Posting = New HTNG_ChargePostingRQPosting()
        OTA_ChargePostingRQ.Posting.ID = Guid.NewGuid().ToString()
        OTA_ChargePostingRQ.Posting.Void = False

        OTA_ChargePostingRQ.PropertyInfo = New HTNG_RequestBaseTypePropertyInfo()
        OTA_ChargePostingRQ.PropertyInfo.HotelCode = LocationCode
        OTA_ChargePostingRQ.PropertyInfo.HotelCodeContext = "POS"

        OTA_ChargePostingRQ.Posting.RevenueCenter = New HTNG_ChargePostingRQPostingRevenueCenter()
        OTA_ChargePostingRQ.Posting.RevenueCenter.Terminal = New HTNG_ChargePostingRQPostingRevenueCenterTerminal()
        OTA_ChargePostingRQ.Posting.RevenueCenter.Terminal.ID = m_objThisEcr.EcrNo
        OTA_ChargePostingRQ.Posting.RevenueCenter.Description = m_objThisEcr.Description

        If Not objCurrentClerk Is Nothing Then
            OTA_ChargePostingRQ.Posting.CashierInfo = New EmployeeInfoType
            OTA_ChargePostingRQ.Posting.CashierInfo.EmployeeId = objCurrentClerk.ClerkID
            OTA_ChargePostingRQ.Posting.CashierInfo.EmployeeTitle = objCurrentClerk.Description
        End If

        OTA_ChargePostingRQ.Posting.Transaction = New HTNG_ChargePostingRQPostingTransaction()
        If lTableNo > 0 Then
            OTA_ChargePostingRQ.Posting.Transaction.Table = lTableNo
        End If
        If lCovers > 0 Then
            OTA_ChargePostingRQ.Posting.Transaction.Covers = lCovers
        End If

        If Not arrItems Is Nothing Then

            ' Grouping relies on SortedList. Each m_szCode must therefore be a non-Nothing key,
            ' and the groups come out in sorted key order rather than in the order the items were
            ' entered.
            If bPostGrouped Then
                Dim objList As System.Collections.SortedList
                objList = New System.Collections.SortedList

                ' Group the Items
                Dim objItem As cPostingItem
                Dim objGroup As cGroupPostingItem

                '******** Group the amounts
                For Each objItem In arrItems
                    ' The first item with a given code creates the group and supplies its
                    ' description. Later items with that code reuse the group.
                    If Not objList.ContainsKey(objItem.m_szCode) Then
                        objGroup = New cGroupPostingItem()
                        objGroup.m_szCode = objItem.m_szCode
                        objGroup.m_szDescription = objItem.m_szRevenueCodeDesription
                        objList.Add(objGroup.m_szCode, objGroup)
                    Else
                        objGroup = objList(objItem.m_szCode)
                    End If

                    ' Adds the item to its group's list and running total. For items A 5.00, B
                    ' 2.00, A 3.00, group A ends at 8.00 with two items and group B at 2.00 with
                    ' one.
                    objGroup.AddItem(objItem)

                Next

                ' Now populate the Request
                Dim objEnum As System.Collections.IDictionaryEnumerator
                Dim objDictionaryEntry As System.Collections.DictionaryEntry

                Dim iPos As Integer

                ' Walks the groups in key order, so with the example above A becomes
                ' RevenueDetails(0) and B RevenueDetails(1).
                objEnum = objList.GetEnumerator
                While objEnum.MoveNext
                    objDictionaryEntry = CType(objEnum.Current, System.Collections.DictionaryEntry)
                    objGroup = objDictionaryEntry.Value

                    If OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails Is Nothing Then
                        iPos = 0
                    Else
                        iPos = OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails.Length
                    End If
                    ReDim Preserve OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos)
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos) = New HTNG_RevenueDetailType

                    ' The detail's Amount is the group total worked out in AddItem. The items
                    ' inside the group keep their own separate amounts.
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Amount = objGroup.m_dValue
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).AmountSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).DecimalPlaces = 2
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Description = objGroup.m_szDescription

                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).GuestViewable = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionDate = dtDate
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionTime = dtDate
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).PMSRevenueCode = objGroup.m_szCode
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionDateSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionTimeSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs = New String(0) {}
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs(0) = szFolioID
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account = New UniqueID_Type()
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account.ID = szRoomNo
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account.Type = "Room"

                    ' Each original item becomes a RevenueDetailItem of its group's detail, with
                    ' its own amount, currency, description, code and folio.
                    For Each objItem In objGroup.GetItems
                        Dim iPos2 As Integer
                        If OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems Is Nothing Then
                            iPos2 = 0
                        Else
                            iPos2 = OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems.Length
                        End If
                        ReDim Preserve OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2)
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2) = New HTNG_RevenueDetailItemType()

                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).Amount = objItem.m_dValue
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).AmountSpecified = True
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).CurrencyCode = objItem.m_szCurrencyCode
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).DecimalPlaces = 2
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).Description = objItem.m_szDescription

                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).GuestViewable = True
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).TransactionDate = dtDate
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).PMSRevenueCode = objItem.m_szCode
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).TransactionDateSpecified = True
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).FolioIDs = New String(0) {}
                        OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).RevenueDetailItems(iPos2).FolioIDs(0) = szFolioID

                    Next

                End While
            Else


                ' Without grouping, RevenueDetails gets one entry per item, in the same order as
                ' arrItems.
                For Each objItem As cPostingItem In arrItems
                    Dim iPos As Integer

                    If OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails Is Nothing Then
                        iPos = 0
                    Else
                        iPos = OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails.Length
                    End If
                    ReDim Preserve OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos)
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos) = New HTNG_RevenueDetailType
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Amount = objItem.m_dValue
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).AmountSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).CurrencyCode = objItem.m_szCurrencyCode

                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).DecimalPlaces = 2
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Description = objItem.m_szDescription

                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).GuestViewable = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionDate = dtDate
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).PMSRevenueCode = objItem.m_szCode
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionDateSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionTime = dtDate
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).TransactionTimeSpecified = True
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs = New String(0) {}
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs(0) = szFolioID
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs = New String(0) {}
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).FolioIDs(0) = szFolioID
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account = New UniqueID_Type()
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account.ID = szRoomNo
                    OTA_ChargePostingRQ.Posting.Transaction.RevenueDetails(iPos).Account.Type = "Room"
                Next

            End If
        End If
        ' As in AddRoomSettleMent, dValue is sent as the total as given, independent of the
        ' details built above.
        OTA_ChargePostingRQ.Posting.TotalPostingAmount = New HTNG_ChargePostingRQPostingTotalPostingAmount()
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.DecimalPlaces = 2
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.CurrencyCode = szCurrencyCode
        OTA_ChargePostingRQ.Posting.TotalPostingAmount.Amount = dValue


        If objSetupResult.m_bResult Then
            Try
                objResponse = m_objService.PostCharge(OTA_ChargePostingRQ)
            Catch ex As Exception
                objRes.m_bError = True
                objRes.m_szError = ex.Message
                HandleException(ex, 6888)
            End Try

            LogPackets("PostToRoom")

            If Not objResponse Is Nothing Then
                DecodeItems(objRes.m_objItems, objResponse.Items, objRes.m_bError, objRes.m_szError)

            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objSetupResult.m_szError

        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Result of both posting calls: an error flag and text, plus the items decoded from the
    ''' response.
    ''' </summary>
    Public Class cPostToRoomResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objItems As New cResponseItems()
        Public m_szTicketNumber As String

    End Class

    ''' <summary>
    ''' Collects the items that share one revenue code during grouped posting, and keeps their
    ''' summed value in m_dValue.
    ''' </summary>
    Public Class cGroupPostingItem
        Public m_szCode As String
        Public m_szDescription As String
        Public m_dValue As Decimal
        Private m_arrItems As New System.Collections.ArrayList

        ''' <summary>
        ''' Returns the live internal list, not a copy. Adding to it directly would bypass AddItem,
        ''' so m_dValue would no longer match the list.
        ''' </summary>
        Public ReadOnly Property GetItems() As System.Collections.ArrayList
            Get
                Return m_arrItems
            End Get
        End Property

        ''' <summary>
        ''' m_dValue starts at zero and rises by each added item's value, so it always equals the
        ''' sum of the items added through this method.
        ''' </summary>
        Public Sub AddItem(ByVal objItem As cPostingItem)
            m_arrItems.Add(objItem)
            m_dValue += objItem.m_dValue
        End Sub
    End Class

    ''' <summary>
    ''' Asks the service for its configuration, requesting both item codes and tenders in one call.
    ''' It then turns every menu item and every tender that has a name into a cChargeCodeRec: menu
    ''' items first, then tenders. When setup fails, no request is made and the setup error is
    ''' returned.
    ''' </summary>
    Public Function GetRoomChargeCodes() As cGetChargeCodesResult
        Dim objGetChargeCodes As New cGetChargeCodesResult()
        Dim szGuid As String
        szGuid = Guid.NewGuid().ToString()
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If objSetupResult.m_bResult Then

            Dim objRequest As New GetConfigInfoRequest()
            Dim objResponse As GetConfigInfoResponse = Nothing

            objRequest.RequestHeader = New RequestHeader()
            objRequest.RequestHeader.ApplicationName = UserName
            objRequest.RequestHeader.InterfaceVersion = "1.0.0"

            ' The declared upper bound is 1, so the array holds exactly two elements, filled at
            ' indexes 0 and 1.
            objRequest.RequestElements = New GetConfigInfoRequestElement(1) {}
            objRequest.RequestElements(0) = New GetConfigInfoRequestElement()
            objRequest.RequestElements(0).InfoType = ConfigInfoRequestType.ItemCodes
            objRequest.RequestElements(1) = New GetConfigInfoRequestElement()
            objRequest.RequestElements(1).InfoType = ConfigInfoRequestType.Tender


            ' On an exception the error is recorded and objResponse stays Nothing, so the mapping
            ' below is skipped and m_arrChargeCodes remains Nothing.
            Try
                objResponse = m_objService.GetConfigInfo(objRequest)
            Catch ex As Exception
                objGetChargeCodes.m_bError = True
                objGetChargeCodes.m_szError = ex.Message
                HandleException(ex, 6888)
            End Try
            LogPackets("GetConfigInfo")

            If Not objResponse Is Nothing Then
                Dim iPos As Integer
                Dim objOut As cResponseItems = Nothing
                ' Called with no items, so this only turns a Nothing m_szError into an empty
                ' string; it neither decodes anything nor clears the error flag.
                DecodeItems(objOut, Nothing, objGetChargeCodes.m_bError, objGetChargeCodes.m_szError)

                If Not objResponse.MenuItems Is Nothing Then
                    For Each objMenuItem As MenuItemDefinition In objResponse.MenuItems
                        ' Definitions with a missing or empty Name array are skipped, so the
                        ' result can hold fewer entries than the response.
                        If Not objMenuItem.Name Is Nothing AndAlso objMenuItem.Name.Length > 0 Then
                            If objGetChargeCodes.m_arrChargeCodes Is Nothing Then
                                iPos = 0
                            Else
                                iPos = objGetChargeCodes.m_arrChargeCodes.Length
                            End If
                            ReDim Preserve objGetChargeCodes.m_arrChargeCodes(iPos)
                            objGetChargeCodes.m_arrChargeCodes(iPos) = New cChargeCodeRec()
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_eType = cChargeCodeRec.eChargeType.eItem
                            ' Only the first Name entry's text and ISO code are taken, even if the
                            ' service supplies names in several languages.
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szDescription = objMenuItem.Name(0).Text
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szISOCode = objMenuItem.Name(0).ISOCode
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szRef = objMenuItem.idRef
                        End If
                    Next
                End If

                ' Tenders are appended after the menu items, so the indexes carry on. Three named
                ' menu items followed by two named tenders give eItem at 0 to 2 and eMedia at 3
                ' and 4.
                If Not objResponse.Tenders Is Nothing Then
                    For Each objTender As TenderDefinition In objResponse.Tenders
                        If Not objTender.Name Is Nothing AndAlso objTender.Name.Length > 0 Then
                            If objGetChargeCodes.m_arrChargeCodes Is Nothing Then
                                iPos = 0
                            Else
                                iPos = objGetChargeCodes.m_arrChargeCodes.Length
                            End If
                            ReDim Preserve objGetChargeCodes.m_arrChargeCodes(iPos)
                            objGetChargeCodes.m_arrChargeCodes(iPos) = New cChargeCodeRec()
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_eType = cChargeCodeRec.eChargeType.eMedia
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szDescription = objTender.Name(0).Text
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szISOCode = objTender.Name(0).ISOCode
                            objGetChargeCodes.m_arrChargeCodes(iPos).m_szRef = objTender.idRef

                        End If
                    Next

                End If
            End If
        Else
            objGetChargeCodes.m_bError = True
            objGetChargeCodes.m_szError = objSetupResult.m_szError
        End If

        Return objGetChargeCodes
    End Function

    ''' <summary>
    ''' Sends a GetTransactionRequest scoped to LocationCode and this terminal's EcrNo, and passes
    ''' szType as the TransactionGUID. The returned object reports only whether setup or the call
    ''' failed, along with the error text.
    ''' </summary>
    Public Function GetTransaction(ByVal szType As String) As cGetTransactionResult
        Dim objGetTransactions As New cGetTransactionResult()
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If objSetupResult.m_bResult Then

            Dim objRequest As New GetTransactionRequest()
            Dim objResponse As GetTransactionResponse = Nothing

            objRequest.LocationRef = LocationCode
            objRequest.RevenueCenterRef = m_objThisEcr.EcrNo


            objRequest.RequestHeader = New RequestHeader()
            objRequest.RequestHeader.ApplicationName = UserName
            objRequest.RequestHeader.InterfaceVersion = "1.0.0"

            objRequest.TransactionGUID = szType

            ' An exception flags the result and goes to HandleException. The call's XML is logged
            ' afterwards either way.
            Try
                objResponse = m_objService.GetTransaction(objRequest)
            Catch ex As Exception
                objGetTransactions.m_bError = True
                objGetTransactions.m_szError = ex.Message
                HandleException(ex, 6888)
            End Try
            If Not objResponse Is Nothing Then
                Dim objResults As RequestResult = objResponse.Result
            End If
            LogPackets("GetTransaction")

        Else
            objGetTransactions.m_bError = True
            objGetTransactions.m_szError = objSetupResult.m_szError

        End If
        Return objGetTransactions
    End Function

    ''' <summary>
    ''' Writes three eXMLCalls log lines under AppPath: the service URL, then the request XML and
    ''' the response XML as held by the client. It does nothing when the client was never created.
    ''' </summary>
    Private Sub LogPackets(ByVal szCall As String)
        If Not m_objService Is Nothing Then
            EposDatabase.cLog.Log(AppPath, EposDatabase.cLog.eLogType.eXMLCalls, szCall & " URL: = " & m_objService.Url.ToString)
            EposDatabase.cLog.Log(AppPath, EposDatabase.cLog.eLogType.eXMLCalls, szCall & "Sent: = " & m_objService.GetRequestXml)
            EposDatabase.cLog.Log(AppPath, EposDatabase.cLog.eLogType.eXMLCalls, szCall & " Got: = " & m_objService.GetResponseXml)
        End If
    End Sub

    ''' <summary>
    ''' Reads reservations. A non-empty szRoomNo narrows the request to that room; an empty string
    ''' sends no read criteria. szRoomNo must not be Nothing, because its Length is read. Each
    ''' reservation that has guests is turned into cRoomInfo entries, and the guests are attached to
    ''' the last entry made for that reservation.
    ''' </summary>
    Public Function GetRoomAccounts(ByVal szRoomNo As String, ByVal iSiteID As Integer) As cGetRoomAccountsResult
        Dim objResponse As OTA_ResRetrieveRS = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()


        Dim objRQ As New OTA_ReadRQ()
        Dim objRes As New cGetRoomAccountsResult()
        objRQ.EchoToken = Guid.NewGuid().ToString()
        objRQ.TimeStamp = Date.Now
        objRQ.Target = OTA_ReadRQTarget.Production
        objRQ.Version = 1

        '' This section actually can be last as subroutine for the XML handling, decode etc...
        objRQ.POS = New SourceType(0) {}
        objRQ.POS(0) = New SourceType()
        objRQ.POS(0).TerminalID = m_objThisEcr.EcrNo
        objRQ.POS(0).RequestorID = New SourceTypeRequestorID()
        objRQ.POS(0).RequestorID.ID = UserName
        objRQ.POS(0).RequestorID.Type = "1"

        If szRoomNo.Length > 0 Then
            Dim objReadRequest As New OTA_ReadRQReadRequests()
            Dim objHotelReadRequest As New OTA_ReadRQReadRequestsHotelReadRequest()

            objHotelReadRequest.Verification = New VerificationType()
            objHotelReadRequest.Verification.TPA_Extensions = New TPA_ExtensionsType()
            ' The Room element holding RoomID is built from text and declares an empty default
            ' namespace, so it goes into the extension without the service's namespace.
            Dim objRoomDoc As System.Xml.XmlElement = EposDatabase.cUtilities.CreateXMLElement("<Room RoomID=""" & szRoomNo & """ xmlns=""""/>")
            objHotelReadRequest.Verification.TPA_Extensions.Any = New System.Xml.XmlElement(0) {}
            objHotelReadRequest.Verification.TPA_Extensions.Any(0) = objRoomDoc

            objReadRequest.Items = New Object(0) {}

            objReadRequest.Items(0) = objHotelReadRequest

            objRQ.ReadRequests = objReadRequest
        End If

        ' The request is built even when setup failed, but it is sent only when setup succeeded.
        ' Otherwise the setup error is returned and m_arrRoomInfo stays Nothing.
        If objSetupResult.m_bResult Then
            Try
                objResponse = m_objService.RetrieveReservations(objRQ)
            Catch ex As Exception
                objRes.m_bError = True
                objRes.m_szError = ex.Message

                HandleException(ex, 6856)
            End Try
            LogPackets("GetRoomAccounts")

            If Not objResponse Is Nothing Then
                ' Decoding fills m_objItems.m_objResList, and the nested checks below walk that
                ' list.
                Call DecodeItems(objRes.m_objItems, objResponse.Items, objRes.m_bError, objRes.m_szError)

                ' <Start> Reservations into my Rooms
                If Not objRes.m_objItems Is Nothing Then
                    If Not objRes.m_objItems.m_objResList Is Nothing Then
                        If Not objRes.m_objItems.m_objResList.Items Is Nothing Then
                            If objRes.m_objItems.m_objResList.Items.Length > 0 Then

                                For Each objObject As HotelReservationType In objRes.m_objItems.m_objResList.Items
                                    If Not objObject.ResGuests Is Nothing Then
                                        ' Reservations with no guests add no rooms at all.
                                        If objObject.ResGuests.Length > 0 Then
                                            Dim iPos As Integer
                                            ' -1 means no room entry has been made for this
                                            ' reservation yet. It stays -1 when no room stay has
                                            ' room types, and the reservation's guests are then
                                            ' left out.
                                            iPos = -1

                                            If Not objObject.RoomStays Is Nothing AndAlso objObject.RoomStays.Length > 0 Then
                                                For Each objRoomStay As ArrayOfRoomStaysTypeRoomStayRoomStay In objObject.RoomStays


                                                    If Not objRoomStay.RoomTypes Is Nothing Then
                                                        Dim i2 As Integer
                                                        i2 = objRoomStay.RoomTypes.Length

                                                        ' Exit For at the end of the body means only the
                                                        ' first room type of each room stay produces an
                                                        ' entry, so each room stay adds at most one room.
                                                        For Each objRoomType As RoomTypeType In objRoomStay.RoomTypes
                                                            If objRes.m_arrRoomInfo Is Nothing Then
                                                                iPos = 0
                                                            Else
                                                                iPos = objRes.m_arrRoomInfo.Length
                                                            End If

                                                            ReDim Preserve objRes.m_arrRoomInfo(iPos)
                                                            objRes.m_arrRoomInfo(iPos) = New cRoomInfo()

                                                            objRes.m_arrRoomInfo(iPos).m_szRoomNo = objRoomType.RoomID
                                                            objRes.m_arrRoomInfo(iPos).m_szRoomTypeCode = objRoomType.RoomTypeCode
                                                            objRes.m_arrRoomInfo(iPos).m_szRoomType = objRoomType.RoomType

                                                            ' The balance is read from the reservation's
                                                            ' extension elements with GETxmlElementVal, asking
                                                            ' for "Balance" and "Amount", so every room stay of
                                                            ' a reservation gets the same figure.
                                                            objRes.m_arrRoomInfo(iPos).m_dBalance = EposDatabase.cUtilities.GETxmlElementVal(objObject.TPA_Extensions.Any, "Balance", "Amount")

                                                            Exit For
                                                        Next
                                                    End If
                                                Next
                                            End If

                                            ' Guests go to index iPos, the last room added for
                                            ' this reservation. A reservation with two room stays
                                            ' therefore lists all its guests under the second room
                                            ' only.
                                            If iPos <> -1 Then
                                                For Each objResGuest As ResGuestType In objObject.ResGuests
                                                    If Not objResGuest.Profiles Is Nothing Then
                                                        For Each objProfile As ArrayOfProfilesTypeProfileInfoProfileInfo In objResGuest.Profiles
                                                            If Not objProfile.Profile Is Nothing Then
                                                                If Not objProfile.Profile.Customer Is Nothing Then
                                                                    Dim szFolio As String = String.Empty

                                                                    ' The folio is the ID of the first UniqueID whenever
                                                                    ' the array has at least one entry. Otherwise it
                                                                    ' stays empty.
                                                                    If Not objProfile.UniqueID Is Nothing Then
                                                                        If objProfile.UniqueID.Length = 1 Then
                                                                            szFolio = objProfile.UniqueID(0).ID
                                                                        ElseIf objProfile.UniqueID.Length >= 1 Then
                                                                            szFolio = objProfile.UniqueID(0).ID
                                                                        End If
                                                                    End If

                                                                    ' Each profile's customer is added as guests.
                                                                    ' AddGuest also overwrites the room's folio, so the
                                                                    ' room keeps the folio of the last profile
                                                                    ' processed.
                                                                    objRes.m_arrRoomInfo(iPos).AddGuest(objProfile.Profile.Customer, szFolio)
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objSetupResult.m_szError

        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Disposes the client and sets the field back to Nothing, so a later SetupService would build
    ''' a new client.
    ''' </summary>
    Private Sub CloseService()
        If Not m_objService Is Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Becomes True after the first Dispose, so the client is closed at most once.
    ''' </summary>
    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The client is closed only on the first call. The flag is set afterwards, so repeated
        ' Dispose calls do nothing.
        If Not Me.m_bdisposedValue Then
            Call CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Runs the cleanup, then tells the garbage collector to skip finalization for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Copies the settings into the base properties and fields. No client is created here; the
    ''' first SetupService call creates it, so a bad URL only shows up when a request method runs.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, _
                        ByVal szWebServiceURL As String, ByVal iRoomsWebServiceTimeout As Integer, _
                        ByVal bDisableKeepAliveOnWebServices As Boolean, _
                        ByVal bSendDataInChunksOnWebServices As Boolean, _
                        ByVal szUserName As String, ByVal szPassword As String, ByVal szRoomsSiteID As String, ByVal szLocationCode As String)

        ' The base class is initialized before any of its properties are assigned below.
        MyBase.New()


        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        URL = szWebServiceURL
        WebServiceTimeout = iRoomsWebServiceTimeout
        ' The option is stored in inverted form. Passing bDisableKeepAliveOnWebServices True gives
        ' KeepAliveService False, which SetupService then copies to the client.
        KeepAliveService = Not bDisableKeepAliveOnWebServices
        SendChunked = bSendDataInChunksOnWebServices
        UserName = szUserName
        Password = szPassword
        m_szRoomsSiteID = szRoomsSiteID
        LocationCode = szLocationCode

    End Sub
End Class
