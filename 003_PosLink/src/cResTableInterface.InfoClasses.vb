' Holds the reservation interface's connection and lookup state, its keep-alive sender, its
' constructor, and the nested record types that carry tables, areas, bookings and call results.
' SendKeepAlive works only for the eResult interface. It builds a one-line request with cXML,
' connects the keep-alive socket if needed, and tries the send twice with a reconnect in between.
' It then records whether the interface is open or closed and waits for a reply. Most record types
' wrap their string fields so that reading them gives an empty string instead of Nothing.
' cTableAvailInfo packs its fields into a Chr(4)-separated string and reads them back by position,
' and cAreaRec keeps its tables in a Hashtable keyed by table ID.
Imports System.Threading
Imports EposDatabase.cTransaction
Imports EposDatabase.cInterfaces
Imports EposDatabase.cInterfaces.cTableResInterface
Imports PosLink.cCRMDB.cCustomerEventRec
Imports System.Xml
Imports EposDatabase


Partial Public Class cResTableInterface

#Region "Variables"

    Private m_szTimeZone As String = String.Empty
    Private m_szTableLocation As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_eLoyaltySystem As enumLoyaltySystem = enumLoyaltySystem.eNone
    Private m_szIP As String = String.Empty
    Private m_bInTimerFunction As Boolean = False
    Private m_szAppPath As String = String.Empty
    Private m_szVersionString As String = String.Empty
    Private m_eLogType As cLog.eLogType = cLog.eLogType.eTables
    ''' <summary>
    ''' Starts at the moment the object is created, so any comparison against it is already due from
    ''' the start.
    ''' </summary>
    Private m_dtNextSendFileTime As Date = Date.Now

    ''' <summary>
    ''' These lookup tables are created with the object, so code that reads them never has to check
    ''' for Nothing.
    ''' </summary>
    Private m_arrAreas As Hashtable = New Hashtable
    Private m_arrSpecialRequests As Hashtable = New Hashtable
    Private m_arrCustomerTypes As Hashtable = New Hashtable
    Private m_arrChannels As Hashtable = New Hashtable
    Private m_arrIntrests As Hashtable = New Hashtable

    ''' <summary>
    ''' Zero until it is first set, so it cannot equal any real day number.
    ''' </summary>
    Private m_iLastInitDay As Integer = 0

    Private m_objDesignMyNightEventSettings As cDesignMyNightVenueRec = New cDesignMyNightVenueRec

#End Region

#Region "Properties"

#End Region

    ''' <summary>
    ''' Does nothing unless the interface is eResult; for every other interface the call returns at
    ''' once without touching the socket or the interface state.
    ''' </summary>
    Private Sub SendKeepAlive()
        If m_eInterface = enumReservationInterface.eResult Then
            Dim pResult As New cResult
            pResult.m_eReservationSystem = m_eInterface

            Dim szLine As String
            Dim objXML As New cXML
            ' Chr(34) is the double quote, so the single line sent is the KEEP_ALIVE request
            ' element with its type attribute quoted.
            szLine = "<request type=" & Chr(34) & "KEEP_ALIVE" & Chr(34) & "/>"
            objXML.AddLine(szLine)
            ' Connects only when the socket is not already connected, so repeated keep-alives
            ' reuse one connection.
            If m_objKeepAliveSocket.IsConnected = False Then
                m_objKeepAliveSocket.Connect(m_iPort, ResURL, 5)
            End If
            Dim bOK As Boolean
            ' Two attempts at most. If the first send fails, Reconnect is tried; if that also
            ' fails the socket is disconnected and the state set to eClosed, but the second send
            ' is still tried. For example: send fails, reconnect succeeds, send succeeds, and the
            ' state ends as eOpen.
            For iLoop As Integer = 1 To 2
                bOK = m_objKeepAliveSocket.SendTCPData(objXML.Data, False, cLog.eLogType.eNone)
                If bOK Then
                    m_eInterFaceState = eNumInterFaceState.eOpen
                    Exit For
                Else
                    If Not m_objKeepAliveSocket.Reconnect() Then
                        m_objKeepAliveSocket.Disconnect()
                        m_eInterFaceState = eNumInterFaceState.eClosed
                    End If
                End If
            Next
            ' After two failed sends the error goes into pResult and the method returns before
            ' waiting, so no reply is read on a failed link.
            If Not bOK Then
                pResult.ErrorState = eNumErrorState.eCommsError
                pResult.ErrorMessage = "Failed To Send Data To " & m_objKeepAliveSocket.PortString
                Exit Sub
            End If
            ' Reads the reply only until its closing "/>", which matches the self-closing form of
            ' the request sent.
            m_objKeepAliveSocket.WaitForReply(10, "/>")

        End If

    End Sub

    ''' <summary>
    ''' Creates two separate TCP objects: one for normal traffic and one used only by SendKeepAlive.
    ''' Connecting or disconnecting the keep-alive socket therefore leaves m_objSocket alone.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String, ByVal szVersionString As String)
        m_objOAuth = New cOAuth(szAppPath, szVersionString)
        m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, szVersionString)
        m_objSocket = New cTCP(False, szAppPath, cLog.eLogType.eNone)
        m_objKeepAliveSocket = New cTCP(False, szAppPath, cLog.eLogType.eNone)
    End Sub

#Region "Results"

    ''' <summary>
    ''' Result of a free-table query: an error state and message, plus the tables found. The array
    ''' stays Nothing until it is assigned.
    ''' </summary>
    Public Class cGetNextFreeTablesResult

        Public m_eErrorState As eNumErrorState
        Public m_szError As String = String.Empty
        Public m_arrTables() As cTableAvailInfo

    End Class

    ''' <summary>
    ''' Result of a status update: the error state and message, plus the reservation status and its
    ''' text description.
    ''' </summary>
    Public Class cUpdateStatusResult

        Public m_eErrorState As eNumErrorState
        Public m_szError As String = String.Empty
        Public m_eResState As EposDatabase.cTransaction.eNumResStatus
        Public m_szStatusDescription As String = String.Empty

    End Class

#End Region

#Region "Classes and structures"

    ''' <summary>
    ''' One booking row as the POS sees it. Because it implements IComparer, an instance can be
    ''' passed to a Sort call to order a list of rows by booking time.
    ''' </summary>
    Public Class cCheckStatusInfo
        Implements IComparer

        Private m_eSortOrder As eSortOrder
        Private m_szTableNo As String
        Private m_lAreaID As Long
        Public m_lPosTable As Long
        Private m_szBookingRef As String = String.Empty
        Private m_szResTableRef As String = String.Empty
        Private m_szResCheckID As String = String.Empty
        Private m_szPosStatus As String = String.Empty
        Private m_szGuestName As String
        Public m_arrDeposits() As cRoomDepositRec
        Private m_szLoyaltyCardNo As String = ""
        Public m_arrPreOrders As ArrayList
        Private m_szEMailAddress As String
        Private m_szCustomField As String
        Private m_szInfo As String
        Public m_iCovers As Integer
        Public m_szSpecialRequests As String = String.Empty
        Public m_dtBookingTime As Date
        Public m_eResType As EposDatabase.cTransaction.eNumResType
        Public m_eArivalStatus As eNumArivalStatus
        Private m_szListStatusText As String
        Public m_bAutoOpen As Boolean = False
        Public m_bBookingClosed As Boolean

        Public Enum eSortOrder As Integer
            eNone = 0
            eSortTime = 1
        End Enum

        Public Property SortOrder As eSortOrder
            Get
                Return m_eSortOrder
            End Get
            Set(value As eSortOrder)
                m_eSortOrder = value
            End Set
        End Property

        Public Property ListStatusText As String
            Get
                ' ListStatusText has no default value, so this check turns the unset field into an
                ' empty string.
                If m_szListStatusText Is Nothing Then Return String.Empty
                Return m_szListStatusText
            End Get
            Set(value As String)
                m_szListStatusText = value
            End Set
        End Property

        Public Property PosStatus As String
            Get
                If m_szPosStatus Is Nothing Then Return String.Empty
                Return m_szPosStatus
            End Get
            Set(value As String)
                m_szPosStatus = value
            End Set
        End Property

        Public Property LoyaltyCardNo As String
            Get
                If m_szLoyaltyCardNo Is Nothing Then Return String.Empty
                ' The card number is stored exactly as given and trimmed only when read, so the
                ' field itself can still hold surrounding spaces.
                Return Trim(m_szLoyaltyCardNo)
            End Get
            Set(value As String)
                m_szLoyaltyCardNo = value
            End Set
        End Property

        ''' <summary>
        ''' Walk-ins with no name read as "Walk In". Reading the property also changes the field: a
        ''' stored "null" in any case, such as "NULL", is replaced by an empty string. So for a
        ''' walk-in holding "NULL", the field becomes "" and the getter returns "Walk In"; for any
        ''' other type it returns "".
        ''' </summary>
        Public Property GuestName As String
            Get
                If m_szGuestName Is Nothing Then
                    If m_eResType = eNumResType.eWalkIn Then Return "Walk In"
                    Return String.Empty
                End If

                If m_szGuestName.ToLower = "null" Then
                    m_szGuestName = String.Empty
                End If

                If m_szGuestName.Length = 0 Then
                    If m_eResType = eNumResType.eWalkIn Then Return "Walk In"
                End If

                Return m_szGuestName
            End Get
            Set(value As String)
                m_szGuestName = value
            End Set
        End Property

        Public Property ResTableRef As String
            Get
                If m_szResTableRef Is Nothing Then Return String.Empty
                Return m_szResTableRef
            End Get
            Set(value As String)
                m_szResTableRef = value
            End Set
        End Property

        Public Property BookingRef As String
            Get
                If m_szBookingRef Is Nothing Then Return String.Empty
                Return m_szBookingRef
            End Get
            Set(value As String)
                m_szBookingRef = value
            End Set
        End Property

        Public Property ResCheckID As String
            Get
                If m_szResCheckID Is Nothing Then Return String.Empty
                Return m_szResCheckID
            End Get
            Set(value As String)
                m_szResCheckID = value
            End Set
        End Property

        Public Property EMailAddress As String
            Get
                If m_szEMailAddress Is Nothing Then Return String.Empty
                Return m_szEMailAddress
            End Get
            Set(value As String)
                m_szEMailAddress = value
            End Set
        End Property

        Public Property CustomField As String
            Get
                If m_szCustomField Is Nothing Then Return String.Empty
                Return m_szCustomField
            End Get
            Set(value As String)
                m_szCustomField = value
            End Set
        End Property

        Public Property Info As String
            Get
                If m_szInfo Is Nothing Then Return String.Empty
                Return m_szInfo
            End Get
            Set(value As String)
                m_szInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Converts TableNo with CLng and falls back to 0 on any conversion failure. For example,
        ''' "12" gives 12 and "12A" gives 0. An empty number gives 0 without attempting the
        ''' conversion.
        ''' </summary>
        Public ReadOnly Property LongTableNo As Long
            Get
                Dim lTableNo As Long = 0
                If TableNo.Length > 0 Then
                    Try
                        lTableNo = CLng(TableNo)
                    Catch ex As Exception
                        lTableNo = 0
                    End Try
                End If
                Return lTableNo
            End Get
        End Property

        Public Property AreaID As Long
            Get
                Return m_lAreaID
            End Get
            Set(value As Long)
                m_lAreaID = value
            End Set
        End Property

        Public Property TableNo As String
            Get
                If m_szTableNo Is Nothing Then Return String.Empty
                Return m_szTableNo
            End Get
            Set(value As String)
                m_szTableNo = value
            End Set
        End Property

        ''' <summary>
        ''' The sort order used is that of the comparer instance itself, not of x or y.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Uses the non-short-circuit And, so both type tests always run. A Nothing argument
            ' fails its TypeOf test and also causes the ArgumentException.
            If Not (TypeOf x Is cCheckStatusInfo And TypeOf y Is cCheckStatusInfo) Then
                Throw New ArgumentException("Objects to compare must be of type 'cCheckStatusInfo'")
            End If

            Dim objX As cCheckStatusInfo = CType(x, cCheckStatusInfo)
            Dim objY As cCheckStatusInfo = CType(y, cCheckStatusInfo)

            ' Both branches compare booking times in ascending order, so the SortOrder value has
            ' no effect on the result.
            Select Case m_eSortOrder
                Case eSortOrder.eSortTime
                    Return objX.m_dtBookingTime.CompareTo(objY.m_dtBookingTime)
                Case Else
                    Return objX.m_dtBookingTime.CompareTo(objY.m_dtBookingTime)
            End Select
        End Function

    End Class

    ''' <summary>
    ''' A table definition belonging to an area, identified by its numeric ID and by its display
    ''' number.
    ''' </summary>
    Public Class cTableInfo

        Private m_lTableId As Long
        Private m_szNumber As String
        Private m_szTableName As String
        Private m_iCovers As Integer
        Private m_iMinCovers As Integer
        Private m_lAreaId As Long

        Public Property TableID As Long
            Get
                Return m_lTableId
            End Get
            Set(value As Long)
                m_lTableId = value
            End Set
        End Property

        Public Property AreaId As Long
            Get
                Return m_lAreaId
            End Get
            Set(value As Long)
                m_lAreaId = value
            End Set
        End Property

        Public Property MinCovers As Integer
            Get
                ' Any stored value below 1 reads as 1, so a table with an unset minimum (0)
                ' reports a minimum of one cover.
                If m_iMinCovers < 1 Then Return 1
                Return m_iMinCovers
            End Get
            Set(value As Integer)
                m_iMinCovers = value
            End Set
        End Property

        Public Property Covers As Integer
            Get
                Return m_iCovers
            End Get
            Set(value As Integer)
                m_iCovers = value
            End Set
        End Property

        Public Property TableName As String
            Get
                If m_szTableName Is Nothing Then Return String.Empty
                Return m_szTableName
            End Get
            Set(value As String)
                m_szTableName = value
            End Set
        End Property

        Public Property TableNo As String
            Get
                If m_szNumber Is Nothing Then Return String.Empty
                Return m_szNumber
            End Get
            Set(value As String)
                ' The setter trims the number, so " 7 " is stored as "7". The area lookups compare
                ' numbers exactly, so callers must pass trimmed numbers to get a match.
                m_szNumber = value
                If m_szNumber IsNot Nothing Then
                    m_szNumber = Trim(m_szNumber)
                End If
            End Set
        End Property

        Public ReadOnly Property LongTableNo As Long
            Get
                Dim lTableNo As Long = 0
                If TableNo.Length > 0 Then
                    Try
                        lTableNo = CLng(TableNo)
                    Catch ex As Exception
                        lTableNo = 0
                    End Try
                End If
                Return lTableNo
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A table offered as available at m_dtTime, with fields for the time, zone and duration.
    ''' SendString and DecodeSendString move it through a single string.
    ''' </summary>
    Public Class cTableAvailInfo

        Public m_lTableId As Long
        Public m_szNumber As String = String.Empty
        Public m_iCovers As Integer
        Public m_iMaxCovers As Integer
        Public m_iMinCovers As Integer
        Public m_dtTime As Date
        Public m_lAreaID As Long
        Public m_szZone As String = String.Empty
        Public m_szTableID As String = String.Empty
        Public m_szTableName As String = String.Empty
        Public m_iDuration As Integer
        Public m_szDate As String = String.Empty
        Public m_szTime As String = String.Empty

        Public ReadOnly Property SendString As String
            Get
                Dim cSep As Char = Chr(4)
                ' Fields are joined in a fixed order: table ID, number, covers, then day, month,
                ' year, hour, minute and second of m_dtTime, then area, zone, table ID text, name,
                ' duration, date text and time text. A separator follows every field, including
                ' the last. m_iMaxCovers and m_iMinCovers are left out, so they do not survive the
                ' round trip.
                Return String.Empty & m_lTableId & cSep & m_szNumber & cSep & m_iCovers & cSep &
                    m_dtTime.Day & cSep & m_dtTime.Month & cSep & m_dtTime.Year & cSep &
                    m_dtTime.Hour & cSep & m_dtTime.Minute & cSep & m_dtTime.Second & cSep &
                    m_lAreaID & cSep & m_szZone & cSep & m_szTableID & cSep & m_szTableName & cSep &
                    m_iDuration & cSep & m_szDate & cSep & m_szTime & cSep
            End Get
        End Property

        Public Sub DecodeSendString(ByVal szData As String)
            ' The trailing separator written by SendString makes Split return one extra empty
            ' element at index 16. No case matches it, so it is ignored.
            Dim arrFields() As String = szData.Split(Chr(4))
            Dim iDay As Integer
            Dim iMonth As Integer
            Dim iYear As Integer
            Dim iHour As Integer
            Dim iMinute As Integer
            Dim iSecond As Integer

            ' Fields are read by position. Missing trailing fields leave their members unchanged,
            ' and their date parts stay at 0.
            For iLoop As Integer = 0 To arrFields.Length - 1
                Select Case iLoop
                    Case 0
                        m_lTableId = cUtilities.StringToLong(arrFields(iLoop))
                    Case 1
                        m_szNumber = cUtilities.StringtoString(arrFields(iLoop))
                    Case 2
                        m_iCovers = cUtilities.StringToInt(arrFields(iLoop))
                    Case 3
                        iDay = cUtilities.StringToInt(arrFields(iLoop))
                    Case 4
                        iMonth = cUtilities.StringToInt(arrFields(iLoop))
                    Case 5
                        iYear = cUtilities.StringToInt(arrFields(iLoop))
                    Case 6
                        iHour = cUtilities.StringToInt(arrFields(iLoop))
                    Case 7
                        iMinute = cUtilities.StringToInt(arrFields(iLoop))
                    Case 8
                        iSecond = cUtilities.StringToInt(arrFields(iLoop))
                    Case 9
                        m_lAreaID = cUtilities.StringToLong(arrFields(iLoop))
                    Case 10
                        m_szZone = cUtilities.StringtoString(arrFields(iLoop))
                    Case 11
                        m_szTableID = cUtilities.StringtoString(arrFields(iLoop))
                    Case 12
                        m_szTableName = cUtilities.StringtoString(arrFields(iLoop))
                    Case 13
                        m_iDuration = cUtilities.StringToInt(arrFields(iLoop))
                    Case 14
                        m_szDate = cUtilities.StringtoString(arrFields(iLoop))
                    Case 15
                        m_szTime = cUtilities.StringtoString(arrFields(iLoop))
                End Select
            Next

            ' Builds the time from its six parts. When the string is short or the parts are
            ' invalid, for example year 0 or month 0, the Date constructor throws. The exception
            ' is swallowed and m_dtTime keeps its previous value.
            Try
                m_dtTime = New Date(iYear, iMonth, iDay, iHour, iMinute, iSecond, 0)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' This is the type's only constructor, so every instance needs a table number and an area.
        ''' It assigns m_szNumber directly, so unlike the TableNo setter it does not trim the
        ''' number.
        ''' </summary>
        Public Sub New(ByVal szTableNo As String, ByVal lAreaID As Long)
            m_szNumber = szTableNo
            m_lAreaID = lAreaID
        End Sub

        Public Property TableNo As String
            Get
                If m_szNumber Is Nothing Then Return String.Empty
                Return m_szNumber
            End Get
            Set(value As String)
                m_szNumber = value
                If m_szNumber IsNot Nothing Then
                    m_szNumber = Trim(m_szNumber)
                End If
            End Set
        End Property

        Public ReadOnly Property LongTableNo As Long
            Get
                Dim lTableNo As Long = 0
                If TableNo.Length > 0 Then
                    Try
                        lTableNo = CLng(TableNo)
                    Catch ex As Exception
                        lTableNo = 0
                    End Try
                End If
                Return lTableNo
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An area and its tables. The tables are held in a Hashtable whose keys are the tables' Long
    ''' IDs.
    ''' </summary>
    Public Class cAreaRec

        Public m_lAreaID As Long
        Private m_szDescription As String
        Public m_arrTables As Hashtable = New Hashtable

        Public ReadOnly Property TableCount As Integer
            Get
                Return m_arrTables.Count
            End Get
        End Property

        Public Property Description As String
            Get
                If m_szDescription Is Nothing Then Return String.Empty
                Return m_szDescription
            End Get
            Set(value As String)
                m_szDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The first table added under an ID is kept; a later table with the same ID is silently
        ''' ignored.
        ''' </summary>
        Public Sub AddTable(ByVal objTableRec As cTableInfo)
            If Not m_arrTables.ContainsKey(objTableRec.TableID) Then
                m_arrTables.Add(objTableRec.TableID, objTableRec)
            End If
        End Sub

        Public Sub AddTable2(ByVal szTableNo As String, ByVal lTableRef As Long, ByVal lCovers As Long)
            If Not m_arrTables.ContainsKey(lTableRef) Then
                Dim objTable As New cTableInfo
                objTable.AreaId = m_lAreaID
                ' CInt throws an OverflowException if lCovers is outside the Integer range.
                objTable.Covers = CInt(lCovers)
                objTable.TableID = lTableRef
                objTable.TableNo = szTableNo
                ' The key is the Long lTableRef, the same key type AddTable uses, so GetTable
                ' finds tables added by either method.
                m_arrTables.Add(lTableRef, objTable)
            End If
        End Sub

        ''' <summary>
        ''' A linear scan with an exact, case-sensitive comparison. Hashtable order is not defined,
        ''' so if two tables share a number, either one may be returned.
        ''' </summary>
        Public Function GetFromTableNo(ByVal szTableNo As String) As cTableInfo
            Dim objTable As cTableInfo
            For Each objEntry As DictionaryEntry In m_arrTables
                objTable = CType(objEntry.Value, cTableInfo)
                If objTable.TableNo = szTableNo Then
                    Return objTable
                End If
            Next
            Return Nothing
        End Function

        Public Function GetTable(ByVal lTableRef As Long) As cTableInfo
            If m_arrTables.ContainsKey(lTableRef) Then
                Return CType(m_arrTables(lTableRef), cTableInfo)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same scan as GetFromTableNo, but entries whose value is Nothing are skipped instead of
        ''' dereferenced.
        ''' </summary>
        Public Function FindTable(ByVal szTableNo As String) As cTableInfo
            Dim objTable As cTableInfo
            For Each objEntry As DictionaryEntry In m_arrTables
                objTable = CType(objEntry.Value, cTableInfo)
                If objTable IsNot Nothing AndAlso objTable.TableNo = szTableNo Then
                    Return objTable
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Matches the ID's decimal text, so "42" finds table 42 but "042" does not. It scans the
        ''' values rather than using the hash key.
        ''' </summary>
        Public Function FindTableUsingRef(ByVal szId As String) As cTableInfo
            If m_arrTables IsNot Nothing Then
                For Each objTable As cTableInfo In m_arrTables.Values
                    If objTable IsNot Nothing Then
                        If objTable.TableID.ToString = szId Then
                            Return objTable
                        End If
                    End If
                Next
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' m_arrBookings starts as an empty list, so callers can loop over it without a Nothing check
    ''' unless it is reassigned.
    ''' </summary>
    Public Class cGetTodaysBookingsResult
        Public m_eErrorState As eNumErrorState
        Public m_szError As String = String.Empty
        Public m_arrBookings As New ArrayList()
    End Class

    ''' <summary>
    ''' Booking and guest details gathered for one booking. The string fields without initialisers
    ''' start as Nothing, except CustomField and Info, whose properties turn Nothing into an empty
    ''' string.
    ''' </summary>
    Public Class cGetBookingInfoResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szTitle As String
        Public m_szFirstName As String
        Public m_szLastname As String
        Public m_lLoyaltyPoints As Long
        Public m_lScore As Integer
        Public m_dtVisitDate As Date
        Public m_dtNextBirthDay As Date
        Public m_bCustomerFound As Boolean
        Public m_lResCustomerID As Long
        Public m_lStockNetCustomerID As Long
        Public m_szTelephone As String
        Public m_szEmail As String
        Public m_szMobile As String
        Public m_szRequests As String
        Public m_iCovers As Long
        Public m_lOfferCode As Long
        Public m_szTables As String
        Public m_szMenu As String
        Public m_dtLeaveTime As Date
        Public m_arrLabels As ArrayList
        Public m_arrAssignedAreas() As cAssignedAreaRec
        Public m_szCustomerType As String = String.Empty
        Public Property CustomField As String
            Get
                If m_szCustomField Is Nothing Then Return String.Empty
                Return m_szCustomField
            End Get
            Set(value As String)
                m_szCustomField = value
            End Set
        End Property
        Public m_szChannel As String = String.Empty
        Public m_szCompany As String = String.Empty
        Public m_arrPayments() As cRoomDepositRec
        Public m_arrPosTransactions As ArrayList
        Public m_arrPromotions() As cPromotionsRec
        Public m_arrExtras() As cExtrasRec
        Public m_szCustomerComments As String
        Private m_szCustomField As String
        Private m_szInfo As String
        Public Property Info As String
            Get
                If m_szInfo Is Nothing Then Return String.Empty
                Return m_szInfo
            End Get
            Set(value As String)
                m_szInfo = value
            End Set
        End Property
        Public m_szBookingComments As String
        Public m_szBookingRef As String
        Public m_arrKeyboards As cRCloudRequests.cResKeyboardRec()
        Public m_arrPreOrderItems() As cRCloudRequests.cPreOrderItemRec
        Public m_dtBirthDay As Date
        Public m_dtAnniversary As Date
        Public m_szLoyaltyCardNo As String = ""
    End Class


    ''' <summary>
    ''' Result of creating a booking: the error state, message and title, the resulting booking row,
    ''' and the table, time, covers and area of the request.
    ''' </summary>
    Public Class cCreateBookingResult
        Public m_eErrorState As eNumErrorState
        Public m_szError As String = String.Empty
        Public m_szErrorTitle As String = String.Empty
        Public m_objBooking As cCheckStatusInfo
        Public m_bWebException As Boolean
        Public m_szTableNo As String
        Public m_dtBookingTime As Date
        Public m_iCovers As Integer
        Public m_lAreaNo As Long
    End Class

    ''' <summary>
    ''' The general result of a reservation call. It carries the error state, the booking identity
    ''' and guest, deposits and pre-orders, and the table and area.
    ''' </summary>
    Public Class cResult
        Private m_eErrorState As eNumErrorState
        Private m_szError As String = String.Empty
        Private m_szResCheckID As String = String.Empty
        Private m_szBookingRef As String = String.Empty
        Private m_iCovers As Integer = 0
        Private m_szGuestName As String = String.Empty
        Private m_eResState As EposDatabase.cTransaction.eNumResStatus
        Private m_eResType As EposDatabase.cTransaction.eNumResType
        Private m_bWebException As Boolean
        Private m_bUserPressedCancel As Boolean
        Private m_lDepositMedia As Long
        Private m_szEMailAddress As String
        Public m_arrDeposits() As cRoomDepositRec
        Private m_szLoyaltyCardNo As String
        Private m_eLoyaltySystem As EposDatabase.cInterfaces.cTableResInterface.enumLoyaltySystem
        Public m_arrPreOrders As ArrayList
        Public m_eReservationSystem As EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface
        Private m_szResTableRef As String = ""
        Private m_lAreaID As Long
        Private m_lPosTableNo As Long
        Public Property PosTableNo As Long
            Get
                Return m_lPosTableNo
            End Get
            Set(value As Long)
                m_lPosTableNo = value
            End Set
        End Property
        Public Property AreaID As Long
            Get
                Return m_lAreaID
            End Get
            Set(value As Long)
                m_lAreaID = value
            End Set
        End Property
        Public Property ResTableRef As String
            Get
                If m_szResTableRef Is Nothing Then Return String.Empty
                Return m_szResTableRef
            End Get
            Set(value As String)
                m_szResTableRef = value
            End Set
        End Property
        Public Property LoyaltyCardNo As String
            Get
                If m_szLoyaltyCardNo Is Nothing Then Return String.Empty
                Return Trim(m_szLoyaltyCardNo)
            End Get
            Set(value As String)
                m_szLoyaltyCardNo = value
            End Set
        End Property
        Public Property LoyaltySystem As EposDatabase.cInterfaces.cTableResInterface.enumLoyaltySystem
            Get
                Return m_eLoyaltySystem
            End Get
            Set(value As EposDatabase.cInterfaces.cTableResInterface.enumLoyaltySystem)
                m_eLoyaltySystem = value
            End Set
        End Property

        Public Property DepositMedia As Long
            Get
                Return m_lDepositMedia
            End Get
            Set(value As Long)
                m_lDepositMedia = value
            End Set
        End Property

        Public Property ResState As EposDatabase.cTransaction.eNumResStatus
            Get
                Return m_eResState
            End Get
            Set(value As EposDatabase.cTransaction.eNumResStatus)
                m_eResState = value
            End Set
        End Property

        Public Property ResType As EposDatabase.cTransaction.eNumResType
            Get
                Return m_eResType
            End Get
            Set(value As EposDatabase.cTransaction.eNumResType)
                m_eResType = value
            End Set
        End Property

        Public Property WebException As Boolean
            Get
                Return m_bWebException
            End Get
            Set(value As Boolean)
                m_bWebException = value
            End Set
        End Property

        Public Property UserPressedCancel As Boolean
            Get
                Return m_bUserPressedCancel
            End Get
            Set(value As Boolean)
                m_bUserPressedCancel = value
            End Set
        End Property

        Public Property Covers As Integer
            Get
                Return m_iCovers
            End Get
            Set(value As Integer)
                m_iCovers = value
            End Set
        End Property

        Public Property ErrorState As eNumErrorState
            Get
                Return m_eErrorState
            End Get
            Set(value As eNumErrorState)
                m_eErrorState = value
            End Set
        End Property

        Public Property ErrorMessage As String
            Get
                ' Reading the message replaces a Nothing field with an empty string, so later
                ' reads of the field also see "".
                If m_szError Is Nothing Then m_szError = String.Empty
                Return m_szError
            End Get
            Set(value As String)
                m_szError = value
            End Set
        End Property

        Public Property EMailAddress As String
            Get
                If m_szEMailAddress Is Nothing Then Return String.Empty
                Return m_szEMailAddress
            End Get
            Set(value As String)
                m_szEMailAddress = value
            End Set
        End Property
        Public Property ResCheckID As String
            Get
                If m_szResCheckID Is Nothing Then Return String.Empty
                Return m_szResCheckID
            End Get
            Set(value As String)
                m_szResCheckID = value
            End Set
        End Property
        Public Property BookingRef As String
            Get
                ' As with ErrorMessage, the getter writes the empty string back into the field.
                If m_szBookingRef Is Nothing Then m_szBookingRef = String.Empty
                Return m_szBookingRef
            End Get
            Set(value As String)
                m_szBookingRef = value
            End Set
        End Property
        ''' <summary>
        ''' Each call grows the array by exactly one and stores the deposit in the new last slot.
        ''' For example, Nothing becomes length 1 with the deposit at index 0, and length 2 becomes
        ''' length 3 with the deposit at index 2. The array is copied on every call.
        ''' </summary>
        Public Sub AddDeposit(ByVal objDepRec As cRoomDepositRec)

            Dim iNext As Integer
            If m_arrDeposits Is Nothing Then
                iNext = 0
            Else
                iNext = m_arrDeposits.Length
            End If

            ReDim Preserve m_arrDeposits(iNext)
            m_arrDeposits(iNext) = objDepRec

        End Sub

        ''' <summary>
        ''' Follows the same rules as cCheckStatusInfo.GuestName: "Walk In" for walk-ins with no
        ''' name, and a stored "null" is cleared in the field when read.
        ''' </summary>
        Public Property GuestName As String
            Get
                If m_szGuestName Is Nothing Then
                    If m_eResType = eNumResType.eWalkIn Then Return "Walk In"
                    Return String.Empty
                End If

                If m_szGuestName.ToLower = "null" Then
                    m_szGuestName = String.Empty
                End If

                If m_szGuestName.Length = 0 Then
                    If m_eResType = eNumResType.eWalkIn Then Return "Walk In"
                End If

                Return m_szGuestName
            End Get
            Set(value As String)
                m_szGuestName = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A request built line by line (Data joins them), and a reply read into an XML document whose
    ''' elements are looked up by name.
    ''' </summary>
    Partial Private Class cXML
        Private m_szLastError As String = String.Empty
        Private m_arrLines As ArrayList = New ArrayList
        Private m_XMLdoc As XmlDocument = New XmlDocument

        Public Sub AddLine(ByVal szLine As String)
            m_arrLines.Add(szLine)
        End Sub

        ''' <summary>The request's lines, one per line.</summary>
        Public ReadOnly Property Data As String
            Get
                ' Lines are joined with CR LF and no trailing line break, so a one-line request is
                ' exactly that line.
                Return String.Join(vbCrLf, m_arrLines.ToArray())
            End Get
        End Property

        ''' <summary>
        ''' Clears the lines, the loaded document and the last error, so the same object can build
        ''' another request or decode another reply.
        ''' </summary>
        Public Sub Reset()
            m_arrLines.Clear()
            m_XMLdoc = New XmlDocument
            m_szLastError = String.Empty
        End Sub

        ''' <summary>
        ''' Loads a reply; False (with LastError) when it is empty or not XML. szContentType, the
        ''' reply's content type where it came over the web, goes into the error.
        ''' </summary>
        Public Function Decode(ByVal szData As String, ByVal szContentType As String) As Boolean
            ' A fresh document is created before loading, so a failed decode leaves an empty
            ' document and never the previous reply.
            m_XMLdoc = New XmlDocument
            m_szLastError = String.Empty
            ' Nothing becomes empty. Surrounding whitespace and then a leading U+FEFF byte order
            ' mark character are removed, since LoadXml does not accept that character before the
            ' root.
            szData = cUtilities.StringtoString(szData).Trim().TrimStart(ChrW(&HFEFF))
            If szData.Length = 0 Then
                m_szLastError = "No Data"
            Else
                Try
                    m_XMLdoc.LoadXml(szData)
                    Return True
                Catch ex As Exception
                    m_szLastError = ex.Message
                End Try
            End If
            ' The content type is appended only when it is non-empty, so an empty HTML reply gives
            ' an error such as "No Data (text/html)".
            If cUtilities.StringtoString(szContentType).Length > 0 Then m_szLastError &= " (" & szContentType & ")"
            Return False
        End Function

        Public ReadOnly Property LastError As String
            Get
                Return m_szLastError
            End Get
        End Property

        Public ReadOnly Property XMLDoc As XmlDocument
            Get
                Return m_XMLdoc
            End Get
        End Property

        ''' <summary>The elements named szName anywhere in the reply; an empty name gives the top-level nodes.</summary>
        Public Function XMLNodes(ByVal szName As String) As XmlNodeList
            ' With an empty name, the nodes returned are the document's direct children, which can
            ' include a declaration or comments as well as the root element.
            If String.IsNullOrEmpty(szName) Then Return m_XMLdoc.ChildNodes
            Return m_XMLdoc.GetElementsByTagName(szName)
        End Function

        ''' <summary>The text of the first element named szName, or an empty string.</summary>
        Public Function XMLStringValue(ByVal szName As String) As String
            Dim objNodes As XmlNodeList = XMLNodes(szName)
            If objNodes.Count = 0 Then Return String.Empty
            ' InnerText joins the text of all the element's descendants, so an element with
            ' children returns their combined text.
            Return objNodes(0).InnerText
        End Function

        Public Function XMLLongValue(ByVal szName As String) As Long
            ' The conversion is left to cUtilities.StringToLong. A missing element passes it an
            ' empty string.
            Return cUtilities.StringToLong(XMLStringValue(szName))
        End Function
    End Class

#End Region

End Class
