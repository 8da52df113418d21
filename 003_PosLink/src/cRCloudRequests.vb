' Wraps a reservations web service for the till. Each public request method builds the same
' API-key and location headers and joins an endpoint to the configured base URL. It then sends a
' GET or a form-encoded POST through one shared cWebRequest and turns the JSON reply into the
' nested record classes declared here. Callers construct the class with the terminal record and
' connection settings, then call the request methods. Each method returns a small result object
' whose m_bError and m_szError carry failures, with DecodeError turning an error body into
' readable text. Booking replies are decoded by cRCloudBookingRec, which in turn decodes its
' keyboards and pre-order items; status changes travel as the integer values of eStatusCodes.
Imports EposDatabase
Imports EposWebComms

''' <summary>
''' Holds connection settings fixed at construction. None of the request methods change them, so one
''' instance reuses the same headers, base URL and cWebRequest for every call.
''' </summary>
Public Class cRCloudRequests
    Implements IDisposable

    ''' <summary>
    ''' The numeric values are what travel on the wire. UpdateReservation posts CInt of the chosen
    ''' member, and cRCloudBookingRec.DecodeJSON casts status_id straight back, so changing a number
    ''' changes what the server receives and how replies map. A status_id with no member, such as
    ''' 15, still casts without error and shows as Unknown in StatusText.
    ''' </summary>
    Public Enum eStatusCodes
        eNONE = 0
        eUpcoming = 10
        eSeated = 20
        eDrinks = 24
        eStarters = 28
        eMain = 32
        eDessert = 36
        eCleaning = 40
        eCleaned = 44
        eBillPrinted = 50
        eSaleFinalised = 60
        eNoShow = 90
    End Enum

    ''' <summary>
    ''' Only read in the constructor, where its EcrNo becomes the Terminal value of the web request
    ''' object. It must not be Nothing when the constructor runs.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    ''' <summary>
    ''' Trimmed in the constructor. MakeURL adds a slash when it lacks one, so it can be stored with
    ''' or without a trailing slash.
    ''' </summary>
    Private m_szBaseURL As String
    Private m_szVersion As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szAPIKey As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' Created once in the constructor and shared by every request method; it is Nothing until
    ''' then.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' Every log line written by this class goes to this log type.
    ''' </summary>
    Private m_eLogType As cLog.eLogType = cLog.eLogType.R_Cloud

    ''' <summary>
    ''' One free slot from GetNextFreeTables: a time of day as text, a cover count and the list of
    ''' table numbers.
    ''' </summary>
    Public Class cRCloudFreeTableRec

        Public m_iCovers As Integer
        Public m_arrTables As New ArrayList
        Public m_szTime As String

        ''' <summary>
        ''' Parses m_szTime as hours:minutes on today's date. For "19:30" the split gives two parts,
        ''' so the result is today at 19:30:00. Any other part count leaves hour and minute at 0,
        ''' giving midnight today. A value the Date constructor rejects, such as hour 25, is caught
        ''' and the property returns Date's default value. m_szTime must not be Nothing, because
        ''' Split is called on it.
        ''' </summary>
        Public ReadOnly Property DateAndTime As Date
            Get
                Dim dtResult As Date
                Dim parts As String() = m_szTime.Split(New Char() {":"c})
                Dim iHour As Integer
                Dim iMinutes As Integer

                If parts.Length = 2 Then
                    iHour = CInt(cUtilities.StringToLong(parts(0)))
                    iMinutes = CInt(cUtilities.StringToLong(parts(1)))
                End If

                Try
                    dtResult = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, iHour, iMinutes, 0)
                Catch ex As Exception

                End Try

                Return dtResult
            End Get
        End Property

        Public ReadOnly Property TableNo As Long
            Get
                Dim lTableNo As Long

                ' Only the first table counts, and an empty list gives 0. CLng converts the stored
                ' item directly, unlike the booking record's TableNo, which goes through
                ' StringToLong inside a Try.
                If m_arrTables.Count > 0 Then
                    lTableNo = CLng(m_arrTables(0))
                Else
                    lTableNo = 0
                End If
                Return lTableNo
            End Get
        End Property

        Public ReadOnly Property TableString As String
            Get
                Dim szTables As String = String.Empty
                ' Joins all tables with a comma and a space; for example, tables 4 and 12 give "4,
                ' 12". The separator is added only once the string is non-empty, so none comes
                ' before the first item and an empty list gives an empty string.
                For loop1 As Integer = 0 To m_arrTables.Count - 1
                    If szTables.Length > 0 Then
                        szTables &= ", "
                    End If
                    Dim szTableNumber As String = CStr(m_arrTables(loop1))
                    szTables &= szTableNumber
                Next
                Return szTables
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' An x above -1 reads the fields of element x of the array at szObjectID, which is the
        ''' form GetNextFreeTables uses. An x of -1 reads them from the single object at szObjectID
        ''' using dotted paths such as data.time. m_arrTables is replaced by whatever GetArray
        ''' returns, so the list created at declaration is dropped.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)
            If (x > -1) Then
                m_szTime = objDecoder.GetString(szObjectID, x, "time")
                m_iCovers = objDecoder.GetInteger(szObjectID, x, "covers")
                m_arrTables = objDecoder.GetArray(szObjectID, x, "tables")
            Else
                m_szTime = objDecoder.GetString(szObjectID & ".time")
                m_iCovers = objDecoder.GetInteger(szObjectID & ".covers")
                m_arrTables = objDecoder.GetArray(szObjectID & ".tables")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One pre-ordered line of a booking. Decoding always uses the indexed form, so a record is
    ''' only ever filled from an element of an array such as pre_order.data.
    ''' </summary>
    Public Class cPreOrderItemRec

        Public m_lPLU As Long
        Public m_dPrice As Decimal
        Public m_szDescription As String
        Public m_iQuantity As Integer
        Public m_iMin As Integer
        Public m_iMax As Integer
        ''' <summary>
        ''' DecodeJSON does not set this field, so it stays 0 unless a caller sets it.
        ''' </summary>
        Public m_iUsedQty As Integer
        Public m_iPriceLevel As Integer
        Public m_iModifier As Integer
        Public m_lPrintGroup As Long
        Public m_iPromptGroup As Integer
        Public m_bIgnoreCondiments As Boolean

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reads each field from element x of szObjectID. Key casing differs between fields: plu,
        ''' price, quantity, min and max are lower case, while Description, PriceLevel and the rest
        ''' are capitalised. Each key must match the reply exactly. The price comes back as a Double
        ''' and is converted with CDec.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)
            m_lPLU = objDecoder.GetLong(szObjectID, x, "plu")
            m_dPrice = CDec(objDecoder.GetDouble(szObjectID, x, "price"))
            m_szDescription = objDecoder.GetString(szObjectID, x, "Description")
            m_iQuantity = objDecoder.GetInteger(szObjectID, x, "quantity")
            m_iMin = objDecoder.GetInteger(szObjectID, x, "min")
            m_iMax = objDecoder.GetInteger(szObjectID, x, "max")
            m_iPriceLevel = objDecoder.GetInteger(szObjectID, x, "PriceLevel")
            m_iModifier = objDecoder.GetInteger(szObjectID, x, "Modifier")
            m_lPrintGroup = objDecoder.GetLong(szObjectID, x, "PrintGroup")
            m_iPromptGroup = objDecoder.GetInteger(szObjectID, x, "PromptGroup")
            m_bIgnoreCondiments = objDecoder.GetBool(szObjectID, x, "IgnoreCondiments")
        End Sub
    End Class

    ''' <summary>
    ''' A keyboard layout attached to a booking, with its own list of keys read from the nested
    ''' detail.data array.
    ''' </summary>
    Public Class cResKeyboardRec

        Public Class cRcloudKeyboardKey

            Public m_iKeyType As Integer
            Public m_iKeyCols As Integer
            Public m_iKeyOffset As Long
            Public m_szDescription As String
            Public m_iPriceLevel As Integer
            Public m_bIgnoreCondiments As Boolean
            Public m_dPrice As Decimal
            Public m_iModifier As Integer
            Public m_iFontColour As Integer
            Public m_iBackColour As Integer
            Public m_iFontSize As Integer
            Public m_szFont As String
            Public m_bFontBold As Boolean
            Public m_lPrintGroup As Long
            Public m_iSection As Integer
            Public m_iPromptGroup As Integer
            Public m_iTextAlign As Integer

            Public Sub New()

            End Sub
        End Class

        Public m_szName As String = String.Empty
        Public m_lKeyboardNo As Long
        Public m_iFontColour As Integer
        Public m_iBackColour As Integer
        Public m_iFontSize As Integer
        Public m_szFont As String
        Public m_iTextAlign As Integer
        Public m_bFontBold As Boolean
        Public m_iKeyCols As Integer
        Public m_arrKeys() As cRcloudKeyboardKey

        Public Sub New()

        End Sub

        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)
            m_szName = objDecoder.GetString(szObjectID, x, "Name")
            m_lKeyboardNo = objDecoder.GetLong(szObjectID, x, "KeyboardNo")
            m_iFontColour = objDecoder.GetInteger(szObjectID, x, "FontColour")
            m_iBackColour = objDecoder.GetInteger(szObjectID, x, "BackColour")
            m_iFontSize = objDecoder.GetInteger(szObjectID, x, "FontSize")
            m_szFont = objDecoder.GetString(szObjectID, x, "Font")
            m_bFontBold = objDecoder.GetBool(szObjectID, x, "FontBold")
            m_iKeyCols = objDecoder.GetInteger(szObjectID, x, "KeyCols")
            m_iTextAlign = objDecoder.GetInteger(szObjectID, x, "TextAlign")

            ' The keys sit under detail.data inside element x, and the five-argument getters
            ' address key loop1 of that nested array. m_arrKeys grows by one slot per key with
            ' ReDim Preserve. The first key finds it Nothing and makes a one-element array with
            ' index 0; the second finds length 1 and adds index 1. It is never cleared first, so
            ' decoding the same record twice appends a second copy of the keys. It stays Nothing
            ' when there are no keys.
            Dim arrKeys As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szObjectID, x, "detail.data")
            If arrKeys IsNot Nothing Then
                If arrKeys.m_iMaxArray > -1 Then
                    For loop1 As Integer = 0 To arrKeys.m_iMaxArray
                        Dim objKey As New cRcloudKeyboardKey
                        objKey.m_iKeyCols = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "KeyCols")
                        objKey.m_iKeyType = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "KeyType")
                        objKey.m_iKeyOffset = objDecoder.GetLong(szObjectID, x, "detail.data", loop1, "KeyOffset")
                        objKey.m_szDescription = objDecoder.GetString(szObjectID, x, "detail.data", loop1, "Description")
                        objKey.m_iPriceLevel = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "PriceLevel")
                        objKey.m_bIgnoreCondiments = objDecoder.GetBool(szObjectID, x, "detail.data", loop1, "IgnoreCondiments")
                        objKey.m_dPrice = CDec(objDecoder.GetDouble(szObjectID, x, "detail.data", loop1, "Price"))
                        objKey.m_iModifier = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "Modifier")
                        objKey.m_iFontColour = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "FontColour")
                        objKey.m_iBackColour = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "BackColour")
                        objKey.m_iFontSize = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "FontSize")
                        objKey.m_szFont = objDecoder.GetString(szObjectID, x, "detail.data", loop1, "Font")
                        objKey.m_bFontBold = objDecoder.GetBool(szObjectID, x, "detail.data", loop1, "FontBold")
                        objKey.m_lPrintGroup = objDecoder.GetLong(szObjectID, x, "detail.data", loop1, "PrintGroup")
                        objKey.m_iSection = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "Section")
                        objKey.m_iPromptGroup = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "PromptGroup")
                        objKey.m_iTextAlign = objDecoder.GetInteger(szObjectID, x, "detail.data", loop1, "TextAlign")

                        Dim iSize As Integer
                        If m_arrKeys Is Nothing Then
                            iSize = 0
                        Else
                            iSize = m_arrKeys.Length
                        End If
                        ReDim Preserve m_arrKeys(iSize)
                        m_arrKeys(iSize) = objKey
                    Next
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A reservation as returned by the service, with its tables, status, notes, keyboards and
    ''' pre-order items. The name and reference are private so their properties can turn Nothing
    ''' into an empty string.
    ''' </summary>
    Public Class cRCloudBookingRec

        Public m_lID As Long
        Private m_szBooking_ref As String
        Private m_szCustomername As String
        Public m_dtstart_time As Date
        Public m_dtend_time As Date
        Public m_iCovers As Integer
        Public m_arrTables As New ArrayList
        Public m_eStatusID As eStatusCodes
        Public m_bAutoOpen As Boolean
        Public m_szResCheckID As String
        Public m_szRequest As String = String.Empty
        Public m_arrKeyboards() As cResKeyboardRec
        Public m_arrPreOrderItems() As cPreOrderItemRec

        Public Sub New()

        End Sub

        ''' <summary>
        ''' An x above -1 reads element x of the array at szObjectID, as GetReservations does. An x
        ''' of -1 reads the single object at szObjectID with dotted paths, as the single-booking
        ''' calls do with "data". Both branches decode the same fields.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)
            If (x > -1) Then
                m_lID = objDecoder.GetLong(szObjectID, x, "id")
                m_szBooking_ref = objDecoder.GetString(szObjectID, x, "booking_ref")
                m_szCustomername = objDecoder.GetString(szObjectID, x, "customer_name")

                m_dtstart_time = objDecoder.GetDate(szObjectID, x, "start_time")
                m_dtend_time = objDecoder.GetDate(szObjectID, x, "end_time")
                m_iCovers = objDecoder.GetInteger(szObjectID, x, "covers")
                m_eStatusID = CType(objDecoder.GetInteger(szObjectID, x, "status_id"), eStatusCodes)
                m_bAutoOpen = objDecoder.GetBool(szObjectID, x, "auto_open")
                m_arrTables = objDecoder.GetArray(szObjectID, x, "tables")
                ' The notes come from the nested path booking.data.notes, not from a top-level
                ' field.
                m_szRequest = objDecoder.GetString(szObjectID, x, "booking.data.notes")
                ' Each keyboard is handed to cResKeyboardRec.DecodeJSON with the path szObjectID
                ' plus .keyboards.data and loop1 as its index. It is then appended with the same
                ' ReDim Preserve growth used elsewhere. m_arrKeyboards is not reset, so repeated
                ' decoding appends, and with no keyboards it stays Nothing.
                Dim arrKeyboard As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szObjectID, x, "keyboards.data")
                If arrKeyboard IsNot Nothing Then
                    If arrKeyboard.m_iMaxArray > -1 Then
                        For loop1 As Integer = 0 To arrKeyboard.m_iMaxArray
                            Dim objKeyboard As New cResKeyboardRec
                            objKeyboard.DecodeJSON(objDecoder, szObjectID & ".keyboards.data", loop1)
                            Dim iSize As Integer
                            If m_arrKeyboards Is Nothing Then
                                iSize = 0
                            Else
                                iSize = m_arrKeyboards.Length
                            End If
                            ReDim Preserve m_arrKeyboards(iSize)
                            m_arrKeyboards(iSize) = objKeyboard
                        Next
                    End If
                End If

                ' Pre-order items follow the same pattern under pre_order.data, each decoded by
                ' cPreOrderItemRec. m_arrPreOrderItems stays Nothing when that array is missing or
                ' empty.
                Dim arrPreBasket As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szObjectID, x, "pre_order.data")
                If arrPreBasket IsNot Nothing Then
                    If arrPreBasket.m_iMaxArray > -1 Then
                        For loop1 As Integer = 0 To arrPreBasket.m_iMaxArray
                            Dim objPreBasket As New cPreOrderItemRec
                            objPreBasket.DecodeJSON(objDecoder, szObjectID & ".pre_order.data", loop1)
                            Dim iSize As Integer
                            If m_arrPreOrderItems Is Nothing Then
                                iSize = 0
                            Else
                                iSize = m_arrPreOrderItems.Length
                            End If
                            ReDim Preserve m_arrPreOrderItems(iSize)
                            m_arrPreOrderItems(iSize) = objPreBasket
                        Next
                    End If
                End If
            Else
                ' In the single-object form every key is the dotted path szObjectID plus the field
                ' name, for example "data.id" when called with "data".
                m_lID = objDecoder.GetLong(szObjectID & ".id")
                m_szBooking_ref = objDecoder.GetString(szObjectID & ".booking_ref")
                m_szCustomername = objDecoder.GetString(szObjectID & ".customer_name")

                m_dtstart_time = objDecoder.GetDate(szObjectID & ".start_time")
                m_dtend_time = objDecoder.GetDate(szObjectID & ".end_time")
                m_iCovers = objDecoder.GetInteger(szObjectID & ".covers")
                m_eStatusID = CType(objDecoder.GetInteger(szObjectID & ".status_id"), eStatusCodes)
                m_bAutoOpen = objDecoder.GetBool(szObjectID & ".auto_open")
                m_arrTables = objDecoder.GetArray(szObjectID & ".tables")
                m_szRequest = objDecoder.GetString(szObjectID & ".booking.data.notes")

                Dim arrKeyboard As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szObjectID & ".keyboards.data")
                If arrKeyboard IsNot Nothing Then
                    If arrKeyboard.m_iMaxArray > -1 Then
                        For loop1 As Integer = 0 To arrKeyboard.m_iMaxArray
                            Dim objKeyboard As New cResKeyboardRec
                            objKeyboard.DecodeJSON(objDecoder, szObjectID & ".keyboards.data", loop1)
                            Dim iSize As Integer
                            If m_arrKeyboards Is Nothing Then
                                iSize = 0
                            Else
                                iSize = m_arrKeyboards.Length
                            End If
                            ReDim Preserve m_arrKeyboards(iSize)
                            m_arrKeyboards(iSize) = objKeyboard
                        Next
                    End If
                End If

                ' The arrKeyboard variable is reused here and now refers to the pre_order.data
                ' array, not to keyboards.
                arrKeyboard = objDecoder.GetValue(szObjectID & ".pre_order.data")
                If arrKeyboard IsNot Nothing Then
                    If arrKeyboard.m_iMaxArray > -1 Then
                        For loop1 As Integer = 0 To arrKeyboard.m_iMaxArray
                            Dim objPreBasket As New cPreOrderItemRec
                            objPreBasket.DecodeJSON(objDecoder, szObjectID & ".pre_order.data", loop1)
                            Dim iSize As Integer
                            If m_arrPreOrderItems Is Nothing Then
                                iSize = 0
                            Else
                                iSize = m_arrPreOrderItems.Length
                            End If
                            ReDim Preserve m_arrPreOrderItems(iSize)
                            m_arrPreOrderItems(iSize) = objPreBasket
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string rather than Nothing when no reference was decoded or set, so
        ''' callers can use .Length directly.
        ''' </summary>
        Public Property BookingRef As String
            Get
                If m_szBooking_ref Is Nothing Then
                    Return String.Empty
                End If
                Return m_szBooking_ref
            End Get
            Set(value As String)
                m_szBooking_ref = value
            End Set
        End Property

        ''' <summary>
        ''' Maps the status to display text; for example, 28 gives "Starters". Any value outside the
        ''' enum, which the cast in DecodeJSON allows, gives "Unknown".
        ''' </summary>
        Public ReadOnly Property StatusText As String
            Get
                Dim szStatus As String
                Select Case m_eStatusID
                    Case eStatusCodes.eBillPrinted
                        szStatus = "Bill Printed"
                    Case eStatusCodes.eCleaned
                        szStatus = "Cleaned"
                    Case eStatusCodes.eCleaning
                        szStatus = "Cleaning"
                    Case eStatusCodes.eDessert
                        szStatus = "Dessert"
                    Case eStatusCodes.eDrinks
                        szStatus = "Drinks"
                    Case eStatusCodes.eMain
                        szStatus = "Main"
                    Case eStatusCodes.eNONE
                        szStatus = "None"
                    Case eStatusCodes.eNoShow
                        szStatus = "No Show"
                    Case eStatusCodes.eSaleFinalised
                        szStatus = "Sale Finalised"
                    Case eStatusCodes.eSeated
                        szStatus = "Seated"
                    Case eStatusCodes.eStarters
                        szStatus = "Starters"
                    Case eStatusCodes.eUpcoming
                        szStatus = "Upcoming"
                    Case Else
                        szStatus = "Unknown"
                End Select
                Return szStatus
            End Get
        End Property

        Public Property CustomerName() As String
            Get
                If m_szCustomername Is Nothing Then
                    Return String.Empty
                End If
                Return m_szCustomername
            End Get

            Set(value As String)
                m_szCustomername = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the first table through StringToLong. A missing or empty list gives 0, and any
        ''' exception from the conversion is caught and also yields 0.
        ''' </summary>
        Public ReadOnly Property TableNo As Long
            Get
                Dim lTableNo As Long = 0

                If m_arrTables IsNot Nothing Then
                    If m_arrTables.Count > 0 Then
                        Try
                            lTableNo = cUtilities.StringToLong(CStr(m_arrTables(0)))
                        Catch ex As Exception

                        End Try
                    End If
                End If

                Return lTableNo
            End Get
        End Property

        ''' <summary>
        ''' GetBooking sets this to the ID it was asked for; the value is not read from the reply.
        ''' The getter returns an empty string when it is unset.
        ''' </summary>
        Public Property ResCheckID As String
            Get
                If m_szResCheckID Is Nothing Then
                    Return String.Empty
                End If
                Return m_szResCheckID
            End Get
            Set(value As String)
                m_szResCheckID = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reply of GetTableInfo. m_lMaxCovers is only filled when m_bError is False, and on failure
    ''' m_bTLSError copies the transport's TLS flag.
    ''' </summary>
    Public Class cGetTableInfoResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_bTLSError As Boolean
        Public m_lMaxCovers As Long

        Public Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Reply of GetNextFreeTables. m_arrBookings holds free-slot records and stays Nothing when the
    ''' reply has no data array or that array is empty, so callers must check for Nothing.
    ''' </summary>
    Public Class cGetNextFreeTablesResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bTLSError As Boolean
        Public m_arrBookings() As cRCloudFreeTableRec

        Public Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Reply of GetReservations, built the same way. m_arrBookings stays Nothing when no
    ''' reservations come back.
    ''' </summary>
    Public Class cGetReservationsResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bTLSError As Boolean
        Public m_arrBookings() As cRCloudBookingRec

        Public Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Reply of GetBooking. Unlike the list results it has no TLS flag, and m_objBooking is Nothing
    ''' whenever m_bError is True.
    ''' </summary>
    Public Class cGetBookingResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objBooking As cRCloudBookingRec

        Public Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Reply of AddWalkIn. On success it holds the booking decoded from the service's reply.
    ''' </summary>
    Public Class cAddWalkinResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objBooking As cRCloudBookingRec

        Public Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Shared by TransferTable and UpdateReservation. After a successful call, m_objBooking holds
    ''' the booking decoded from the POST reply.
    ''' </summary>
    Public Class cUpdateReservationResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objBooking As cRCloudBookingRec

        Public Sub New()


        End Sub

    End Class

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Nothing is released in either branch; only disposedValue changes, and the shared
        ' cWebRequest is left as it is.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Finalisation is suppressed even though the class declares no finaliser of its own.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Turns an error body into readable text in up to three steps. It first uses the JSON
    ''' errors.message field if the decoder finds it. Otherwise it uses the text GetXMLValue
    ''' extracts for the exception-message heading of an HTML error page, when that text is
    ''' non-empty. Failing both, it returns the whole body unchanged.
    ''' </summary>
    Private Function DecodeError(ByVal szJSON As String) As String

        Dim objDecoder As New cSimpleJSONRead(szJSON)
        Dim szError As String = szJSON
        Dim szName As String = String.Empty
        Dim objField As cSimpleJSONRead.cFieldRec = objDecoder.GetValue("errors.message")
        If objField IsNot Nothing Then
            szError = objField.StringValue
        Else
            Dim sz As String = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If sz.Length > 0 Then
                szError = sz
            End If
        End If

        Return szError
    End Function

    ''' <summary>
    ''' Looks up one table by number and returns its seat count from data.seats. szTableNo goes into
    ''' the query string as given, with no encoding in this method. On failure the TLS flag and the
    ''' decoded error text are copied from the transport result.
    ''' </summary>
    Public Function GetTableInfo(ByVal szTableNo As String) As cGetTableInfoResult

        Dim objResult As New cGetTableInfoResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogType, "In GetTableInfo")

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        objWebResult = m_objWebRequests.DoGETRequest(MakeURL("rest/res/epos/table?table_number=" & szTableNo), objHeader, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        ' The transport reports failure through m_eErrorCode. Only eError counts as failure, so
        ' any other code is treated as success and its body is decoded; every request method here
        ' uses the same test.
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_bTLSError = objWebResult.m_bTLSError
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetNextFreeTables Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)
            objResult.m_lMaxCovers = decoder.GetLong("data.seats")
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Fetches the next free slots and decodes each element of the data array into a
    ''' cRCloudFreeTableRec. Records are appended by ReDim Preserve, so the array grows one slot per
    ''' element in reply order.
    ''' </summary>
    Public Function GetNextFreeTables() As cGetNextFreeTablesResult

        Dim objResult As New cGetNextFreeTablesResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogType, "In GetNextFreeTables")

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        objWebResult = m_objWebRequests.DoGETRequest(MakeURL("rest/res/epos/next-free-slots"), objHeader, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_bTLSError = objWebResult.m_bTLSError
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetNextFreeTables Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)

            Dim szParentField As String = "data"
            Dim fld As cSimpleJSONRead.cFieldRec
            fld = decoder.GetValue(szParentField)
            If fld IsNot Nothing Then
                If fld.m_iMaxArray > -1 Then
                    For loop1 As Integer = 0 To fld.m_iMaxArray
                        Dim objFreeTable As New cRCloudFreeTableRec
                        objFreeTable.DecodeJSON(decoder, szParentField, loop1)

                        Dim iSize As Integer
                        If objResult.m_arrBookings Is Nothing Then
                            iSize = 0
                        Else
                            iSize = objResult.m_arrBookings.Length
                        End If
                        ReDim Preserve objResult.m_arrBookings(iSize)
                        objResult.m_arrBookings(iSize) = objFreeTable
                    Next
                End If
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Fetches reservations for one day, optionally narrowed to one table. The date is written as
    ''' year-month-day with two-digit month and day, so month 3 and day 5 become 03 and 05, and the
    ''' result is URL-encoded. A table number of 0 or less omits table_number. Each element of data
    ''' becomes a cRCloudBookingRec decoded by index.
    ''' </summary>
    Public Function GetReservations(ByVal dtDate As Date, ByVal lTableNo As Long) As cGetReservationsResult

        Dim objResult As New cGetReservationsResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogType, "In GetReservations")

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim szRequest As String = String.Empty
        Dim szURL As String = "?date="

        szRequest = szURL & cUtilities.UrlEncode2(dtDate.Year & "-" & dtDate.Month.ToString.PadLeft(2, "0"c) & "-" & dtDate.Day.ToString.PadLeft(2, "0"c))

        If lTableNo > 0 Then
            szRequest &= "&table_number=" & lTableNo
        End If
        objWebResult = m_objWebRequests.DoGETRequest(MakeURL("rest/res/epos/reservations" & szRequest), objHeader, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_bTLSError = objWebResult.m_bTLSError
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetReservations Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)

            Dim szParentField As String = "data"
            Dim fld As cSimpleJSONRead.cFieldRec
            fld = decoder.GetValue(szParentField)
            If fld IsNot Nothing Then
                If fld.m_iMaxArray > -1 Then
                    For loop1 As Integer = 0 To fld.m_iMaxArray
                        Dim objBooking As New cRCloudBookingRec
                        objBooking.DecodeJSON(decoder, szParentField, loop1)

                        Dim iSize As Integer
                        If objResult.m_arrBookings Is Nothing Then
                            iSize = 0
                        Else
                            iSize = objResult.m_arrBookings.Length
                        End If
                        ReDim Preserve objResult.m_arrBookings(iSize)
                        objResult.m_arrBookings(iSize) = objBooking
                    Next
                End If
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Creates a walk-in booking by form POST. The body holds covers, customer_name and one
    ''' tables[n] field per positive table number, with n counting only the tables actually sent.
    ''' For example, tables 0, 7 and 9 give tables[0]=7 and tables[1]=9. A Nothing list sends no
    ''' tables. On success the reply's data object is decoded as a single booking.
    ''' </summary>
    Public Function AddWalkIn(ByVal dtDate As Date, ByVal iCovers As Integer, ByVal arrTables As ArrayList, ByVal szCustomerName As String) As cAddWalkinResult

        Dim objResult As New cAddWalkinResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogType, "In AddWalkIn")

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim szRequest As String = String.Empty
        cUtilities.AddRequestField(szRequest, "covers", CStr(iCovers))
        cUtilities.AddRequestField(szRequest, "customer_name", szCustomerName)
        Dim iTableLoop As Integer = 0
        If arrTables IsNot Nothing Then
            For Each lTable As Long In arrTables
                If lTable > 0 Then
                    cUtilities.AddRequestField(szRequest, cUtilities.UrlEncode("tables[" & iTableLoop & "]"), CStr(lTable))
                    iTableLoop = iTableLoop + 1
                End If
            Next
        End If
        objWebResult = m_objWebRequests.DoPostRequest(MakeURL("rest/res/epos/walk-in"), objHeader, szRequest, "application/x-www-form-urlencoded", "application/json;charset=UTF-8")

        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In AddWalkIn Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)

            objResult.m_objBooking = New cRCloudBookingRec
            objResult.m_objBooking.DecodeJSON(decoder, "data", -1)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Fetches one reservation by ID and decodes data as a single object. The ID is then stored in
    ''' m_szResCheckID, because DecodeJSON does not set that field.
    ''' </summary>
    Public Function GetBooking(ByVal szID As String) As cGetBookingResult

        Dim objResult As New cGetBookingResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        objWebResult = m_objWebRequests.DoGETRequest(MakeURL("rest/res/epos/reservation/" & szID), objHeader, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetBooking Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)

            objResult.m_objBooking = New cRCloudBookingRec
            objResult.m_objBooking.DecodeJSON(decoder, "data", -1)
            objResult.m_objBooking.m_szResCheckID = szID
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Moves a booking to a new table in two calls. A GET first reads the booking to learn its
    ''' current tables. The POST then sends tables[0] as the new table and previous_tables[n] for
    ''' each positive old table, numbered as in AddWalkIn. An error in either call sets m_bError
    ''' with decoded text. A Nothing or empty ID skips both calls and returns a result with m_bError
    ''' False and no booking.
    ''' </summary>
    Public Function TransferTable(ByVal szID As String, lToTable As Long) As cUpdateReservationResult

        Dim objResult As New cUpdateReservationResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        If szID IsNot Nothing AndAlso szID.Length > 0 Then

            Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
            Dim szRequest As String = String.Empty

            objWebResult = m_objWebRequests.DoGETRequest(MakeURL("rest/res/epos/reservation/" & szID), objHeader, szRequest, "application/json;charset=UTF-8")
            If objWebResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then

                Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)
                objResult.m_objBooking = New cRCloudBookingRec
                ' This booking is read only for its tables. A successful POST replaces it with the
                ' booking from the POST reply, while a failed POST leaves it in the result
                ' alongside the error.
                objResult.m_objBooking.DecodeJSON(decoder, "data", -1)

                szRequest = String.Empty
                cUtilities.AddRequestField(szRequest, cUtilities.UrlEncode("tables[0]"), CStr(lToTable))
                Dim iTableLoop As Integer = 0
                If objResult.m_objBooking.m_arrTables IsNot Nothing Then
                    For Each lTable As Long In objResult.m_objBooking.m_arrTables
                        If lTable > 0 Then
                            cUtilities.AddRequestField(szRequest, cUtilities.UrlEncode("previous_tables[" & iTableLoop & "]"), CStr(lTable))
                            iTableLoop = iTableLoop + 1
                        End If
                    Next
                End If

                objWebResult = m_objWebRequests.DoPostRequest(MakeURL("rest/res/epos/reservation/" & szID), objHeader, szRequest, "application/x-www-form-urlencoded", "application/json;charset=UTF-8")
                If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objResult.m_bError = True
                    objResult.m_szError = DecodeError(objWebResult.m_szError)
                Else
                    cLog.Log(m_szAppPath, m_eLogType, "In UpdateReservation Got: " & objWebResult.m_szData)
                    decoder = New cSimpleJSONRead(objWebResult.m_szData)

                    objResult.m_objBooking = New cRCloudBookingRec
                    objResult.m_objBooking.DecodeJSON(decoder, "data", -1)
                End If

            Else
                objResult.m_bError = True
                objResult.m_szError = DecodeError(objWebResult.m_szError)
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Posts the new status as its integer value to the same reservation path TransferTable posts
    ''' to; for example, eSeated sends status=20. The reply's data object is decoded as the updated
    ''' booking.
    ''' </summary>
    Public Function UpdateReservation(ByVal szID As String, ByVal eStatus As eStatusCodes) As cUpdateReservationResult

        Dim objResult As New cUpdateReservationResult
        Dim objWebResult As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogType, "In UpdateReservation")

        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim szRequest As String = String.Empty
        cUtilities.AddRequestField(szRequest, "status", CStr(CInt(eStatus)))
        objWebResult = m_objWebRequests.DoPostRequest(MakeURL("rest/res/epos/reservation/" & szID), objHeader, szRequest, "application/x-www-form-urlencoded", "application/json;charset=UTF-8")

        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In UpdateReservation Got: " & objWebResult.m_szData)
            Dim decoder As New cSimpleJSONRead(objWebResult.m_szData)

            objResult.m_objBooking = New cRCloudBookingRec
            objResult.m_objBooking.DecodeJSON(decoder, "data", -1)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Builds a fresh header set for each request, carrying the API key and location fixed at
    ''' construction. Every request method calls this before sending.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim objHeader As New cWebRequest.cHeaderInfo

        objHeader.AddHeader("ApiKey", m_szAPIKey)
        objHeader.AddHeader("Location", m_szLocation)

        Return objHeader
    End Function

    ''' <summary>
    ''' Joins the base URL and the endpoint, adding a slash only when the base lacks one. For
    ''' example, base x/api with endpoint rest/res/epos/walk-in gives x/api/rest/res/epos/walk-in.
    ''' The endpoint is appended as given, query string included. Because the constructor stores
    ''' Trim(szURL), the base is a string here even when Nothing was passed in.
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szURL As String = m_szBaseURL
        If Not szURL.EndsWith("/") Then
            szURL &= "/"
        End If
        szURL &= szEndPoint
        Return szURL
    End Function

    ''' <summary>
    ''' Stores the settings, trimming the URL and the location. It then creates the shared
    ''' cWebRequest and copies the location, the terminal number from objThisEcr.EcrNo, the company
    ''' code and the timeout onto it. The request methods use m_objWebRequests without checking it,
    ''' so they depend on this having run.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szAPIKey As String, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersion As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szAPIKey = szAPIKey
        m_szVersion = szVersion
        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersion)

        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub

End Class
