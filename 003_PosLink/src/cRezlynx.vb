#Region " PosLink : An EPoS Application "
'------------------------------------------------------------------------------------------------------------------------------
'		First version.	Represents: Version 1.0.0.0
'------------------------------------------------------------------------------------------------------------------------------
#End Region

Imports EposDatabase
Imports System.Data.Odbc


#Region " PosLink Rezlynx Database Class "

''' <summary>
''' Wraps a lazily created SOAP client for the room and folio service. Each public method first
''' calls SetupService, then makes one remote call inside Try. None of them returns Nothing: if
''' setup fails, the call throws, or it yields no response, a new response is returned with
''' ExceptionCode 9999 and the current LastException text.
''' </summary>
Public Class cRezlynx
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Collects one multi-line posting for PostTransactionToRoom. It holds a header object plus an
    ''' item array that AddItem extends.
    ''' </summary>
    Public Class cRezTransaction
        Public m_objTransaction As New cRezlynxSoapRequests.FinancialTransactionHeader
        ''' <summary>
        ''' Stays Nothing until the first AddItem. If no item was added, PostTransactionToRoom
        ''' passes Nothing as the item list.
        ''' </summary>
        Public m_arrTransItems() As cRezlynxSoapRequests.FinancialTransaction = Nothing
        Private m_szPostingCode As String
        Private m_szPostingCodeDescription As String
        ''' <summary>
        ''' Returns String.Empty rather than Nothing, so callers can use the value without a null
        ''' check.
        ''' </summary>
        Public ReadOnly Property PostingCodeDescription() As String
            Get
                If m_szPostingCodeDescription Is Nothing Then
                    Return String.Empty
                End If
                Return m_szPostingCodeDescription
            End Get
        End Property
        ''' <summary>
        ''' Like PostingCodeDescription, this turns a Nothing code into String.Empty.
        ''' </summary>
        Public ReadOnly Property PostingCode() As String
            Get
                If m_szPostingCode Is Nothing Then
                    Return String.Empty
                End If
                Return m_szPostingCode
            End Get
        End Property
        ''' <summary>
        ''' Appends one item per call, so after three calls Length is 3 and the newest item sits at
        ''' index 2. ReDim Preserve copies every existing entry on each call. dSingleVal is stored
        ''' as GrossTotal unchanged and is not multiplied by iQty.
        ''' </summary>
        Public Sub AddItem(ByVal iQty As Integer, ByVal iShiftNo As Integer, ByVal dSingleVal As Decimal, ByVal szDesc As String, ByVal szPostingCode As String)
            Dim iOldLength As Integer
            ' An empty list gives iOldLength 0, so the ReDim below creates a one-element array.
            If m_arrTransItems Is Nothing Then
                iOldLength = 0
            Else
                iOldLength = m_arrTransItems.Length
            End If
            ' In VB the bound given is the upper index, so the new length is iOldLength + 1 and
            ' the free slot is at iOldLength.
            ReDim Preserve m_arrTransItems(iOldLength)
            m_arrTransItems(iOldLength) = New cRezlynxSoapRequests.FinancialTransaction
            m_arrTransItems(iOldLength).Quantity = iQty
            m_arrTransItems(iOldLength).ShiftNo = iShiftNo
            m_arrTransItems(iOldLength).GrossTotal = dSingleVal
            m_arrTransItems(iOldLength).Description = szDesc
            m_arrTransItems(iOldLength).AnalysisCode = szPostingCode
        End Sub
        Sub New(ByVal szPostingCode As String, ByVal szPostingCodeDescription As String)
            m_szPostingCode = szPostingCode
            m_szPostingCodeDescription = szPostingCodeDescription
        End Sub
    End Class

#Region " Declarations "

    Private m_objService As cRezlynxSoapRequests = Nothing
    Private m_objThisEcr As cECRRec = Nothing

#End Region

#Region " Utilities "

    ''' <summary>
    ''' Prepares m_objService for one remote call and reports the outcome instead of throwing. The
    ''' client is created once and reused. URL, timeout, proxy, keep-alive and chunking are
    ''' reapplied on every call, so base-class values changed after construction take effect on the
    ''' next call.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult

        Dim objSetupRes As New cSetupServiceResult
        objSetupRes.m_bResult = True
        objSetupRes.m_szError = String.Empty

        ClearExceptions()

        ' If construction throws, m_objService stays Nothing and the URL block below is skipped.
        ' The next SetupService call tries to construct the client again.
        If m_objService Is Nothing Then
            Try
                m_objService = New cRezlynxSoapRequests()
            Catch ex As Exception
                LastException = ex.Message()
                objSetupRes.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            ' An empty URL is replaced by the fixed default endpoint. The length check below
            ' therefore rejects only URLs of 1 to 5 characters.
            If URL.Length = 0 Then
                URL = "https://muk.rezlynx.net/rlxsoapredir/rlxsoap.asmx"
            End If
            If URL.Length > 5 Then

                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message()
                    objSetupRes.m_bResult = False
                End Try
                ' The remaining settings are applied only when the Url assignment succeeded, so a
                ' failed assignment leaves the client unconfigured and the result False.
                If objSetupRes.m_bResult Then
                    ' The stored timeout is scaled by 1000 for the client, so a value of 30
                    ' becomes 30000.
                    m_objService.Timeout = WebServiceTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = Me.KeepAliveService
                    m_objService.SendChunked = Me.SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objSetupRes.m_bResult = False
            End If

        End If
        ' The caller-facing error is the "Web Service Error" text from cUsrTxt.Txt, then a new
        ' line, then LastException.
        If Not objSetupRes.m_bResult Then
            objSetupRes.m_szError = cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException
        End If
        Return objSetupRes

    End Function

#End Region

#Region " Posts "

    ''' <summary>
    ''' The service call takes the payments list before the sales list, the reverse of this method's
    ''' parameter order.
    ''' </summary>
    Public Function PostZRead(ByVal SessionID As String, ByVal objSalesList As cRezlynxSoapRequests.ZReadSales, ByVal objPaymentsList As cRezlynxSoapRequests.ZReadPayments) As cRezlynxSoapRequests.cResponse
        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing


        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmsped_PostZRead(SessionID, objPaymentsList, objSalesList)
            Catch ex As Exception
                HandleException(ex, 3725)
            End Try
        End If
        ' This fallback makes setup failure, a caught exception, and a Nothing reply all look the
        ' same to the caller: a response with ExceptionCode 9999.
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' objFolioItemsAndBalance is ByRef so that the service call can hand back the folio items and
    ''' balance through it.
    ''' </summary>
    Public Function GetRoomBalance(ByVal SessionID As String, ByVal szRoomID As String, ByVal iFolioID As Integer, ByRef objFolioItemsAndBalance As cRezlynxSoapRequests.cpmsbkg_RoomFolioItemsAndBalance) As cRezlynxSoapRequests.cResponse
        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing


        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                ' The fourth and sixth arguments are fixed at 0 and an empty string.
                objRes = m_objService.pmsbkg_RoomFolioItemsAndBalance(SessionID, szRoomID, iFolioID, 0, objFolioItemsAndBalance, "")
            Catch ex As Exception
                HandleException(ex, 6347)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function


    ''' <summary>
    ''' RoomFolioInfoItem is ByRef so that the looked-up folio information reaches the caller. The
    ''' method decides how RetrivalParameter is read.
    ''' </summary>
    Public Function GetRoomFolioInfoV2(ByVal SessionID As String, ByVal RetrivalMethod As cRezlynxSoapRequests.epmsbkg_RoomFolioInfoReq_RetrievalMethod, ByVal RetrivalParameter As String, ByRef RoomFolioInfoItem As cRezlynxSoapRequests.cpmsbkg_RoomFolioInfoV2Item) As cRezlynxSoapRequests.cResponse
        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing


        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmsbkg_GetRoomFolioInfoV2(SessionID, RetrivalMethod, RetrivalParameter, RoomFolioInfoItem)
            Catch ex As Exception
                HandleException(ex, 6347)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' objRooms is ByRef so that the search results reach the caller.
    ''' </summary>
    Public Function GetRoomListFiltered(ByVal SessionID As String, ByVal objFilters As cRezlynxSoapRequests.ReservationBookingSearchFilters, ByRef objRooms As cRezlynxSoapRequests.ReservationBookingSearchResults) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()

        ' When no filters are given, a default search is built: future bookings with Confirmed
        ' status only, returning all guests in name searches. objFilters is ByVal, so the caller's
        ' variable is still Nothing afterwards.
        If objFilters Is Nothing Then
            Dim dArr(0) As cRezlynxSoapRequests.BookingSearchBookingStatus
            dArr(0) = cRezlynxSoapRequests.BookingSearchBookingStatus.Confirmed
            objFilters = New cRezlynxSoapRequests.ReservationBookingSearchFilters
            objFilters.returnAllGuestsInNameSearches = True
            objFilters.bookingType = cRezlynxSoapRequests.BookingSearchBookingType.FutureBooking
            objFilters.bookingStatus = dArr
        End If


        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmsbkg_BookingSearch(SessionID, objFilters, objRooms)
            Catch ex As Exception
                HandleException(ex, 444)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes
    End Function

    ''' <summary>
    ''' The amount is posted as a Double to the given folio of the booking.
    ''' </summary>
    Public Function SendRoomPayment(ByVal SessionID As String, ByVal szBookingRef As String, ByVal szPaymentCode As String, ByVal dValue As Double, ByVal iFolioId As Integer) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                ' The description is always "Room Payment" and the last argument is fixed at 0.
                objRes = m_objService.pmschg_PostPaymentToRoom(SessionID, szBookingRef, szPaymentCode, dValue, "Room Payment", iFolioId, 0)
            Catch ex As Exception
                HandleException(ex, 5065)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' objCodesList is ByRef so that the analysis code list is returned through it.
    ''' </summary>
    Public Function GetAnalList(ByVal szSessionID As String, ByRef objCodesList As cRezlynxSoapRequests.cpmscfg_AnalList) As cRezlynxSoapRequests.cResponse
        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing


        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmscfg_AnalList(szSessionID, objCodesList)
            Catch ex As Exception
                HandleException(ex, 6369)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' This uses the same pattern as GetAnalList but requests the payment type list.
    ''' </summary>
    Public Function GetMediaAnalList(ByVal szSessionID As String, ByRef objCodesList As cRezlynxSoapRequests.cpmscfg_PayTypeList) As cRezlynxSoapRequests.cResponse
        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing


        Dim objSetupRes As cSetupServiceResult = SetupService()
        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmscfg_PayTypeList(szSessionID, objCodesList)
            Catch ex As Exception
                HandleException(ex, 6369)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' SessionID is ByRef so that the session identifier from the login reaches the caller. The
    ''' other calls take that identifier as their first argument.
    ''' </summary>
    Public Function LogIn(ByVal SiteID As String, _
                                 ByVal InterfaceID As String, _
                                 ByVal OperatorCode As String, _
                                 ByVal Password As String, _
                                 ByRef SessionID As String) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()
        ' If the converted interface ID is zero or negative, 52 is used instead.
        Dim iInterfaceID As Integer = cUtilities.StringToInt(InterfaceID)
        If iInterfaceID <= 0 Then
            iInterfaceID = 52
        End If

        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.LogIn(SiteID, iInterfaceID, OperatorCode, Password, SessionID)
            Catch ex As Exception
                HandleException(ex, 6392)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' SessionID is ByRef, so the service call may change the caller's variable.
    ''' </summary>
    Public Function LogOut(ByRef SessionID As String) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()

        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.LogOut(SessionID)
            Catch ex As Exception
                HandleException(ex, 6414)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Posts one line to a room. PostTransactionToRoom sends a header with several lines in one
    ''' call instead.
    ''' </summary>
    Public Function PostToRoom(ByVal SessionID As String, _
                               ByVal PostingMethod As cRezlynxSoapRequests.epmsbkg_RoomFreePostingMethod, _
                               ByVal PostingParameter As String, _
                               ByVal FolioID As Integer, _
                               ByVal AnalCode As String, _
                               ByVal Description As String, _
                               ByVal Quantity As Integer, _
                               ByVal GrossTotal As Decimal, _
                               ByVal ShiftNo As Integer) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()

        If objSetupRes.m_bResult Then
            Try
                objRes = m_objService.pmschg_RoomFreePosting(SessionID, PostingMethod, PostingParameter, FolioID, AnalCode, Description, Quantity, GrossTotal, ShiftNo)
            Catch ex As Exception
                HandleException(ex, 6437)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function


    Public Function PostTransactionToRoom(ByVal SessionID As String, _
                               ByVal PostingMethod As cRezlynxSoapRequests.epmsbkg_RoomFreePostingMethod, _
                               ByVal PostingParameter As String, _
                               ByVal FolioID As Integer, _
                               ByVal objPostTransaction As cRezlynx.cRezTransaction) As cRezlynxSoapRequests.cResponse

        Dim objRes As cRezlynxSoapRequests.cResponse = Nothing

        Dim objSetupRes As cSetupServiceResult = SetupService()

        If objSetupRes.m_bResult Then
            Try
                ' The header and item array of the cRezTransaction are passed as they are, so the
                ' items must be added with AddItem before this call.
                objRes = m_objService.pmschg_PostToRoom(SessionID, PostingMethod, PostingParameter, FolioID, objPostTransaction.m_objTransaction, objPostTransaction.m_arrTransItems)
            Catch ex As Exception
                HandleException(ex, 6437)
            End Try
        End If
        If objRes Is Nothing Then
            objRes = New cRezlynxSoapRequests.cResponse
            objRes.ExceptionCode = 9999
            objRes.ExceptionDescription = LastException
        End If

        Return objRes

    End Function


#End Region

#Region " Construction and Destruction "

    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls


    ''' <summary>
    ''' Disposing and then clearing the reference means a later SetupService call would build a
    ''' fresh client instead of using the disposed one.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag is set after the first call, so repeated Dispose calls close the service only
        ' once.
        If Not Me.m_bdisposedValue Then
            CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to finalize this object, because cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Only stores the settings. No client is created until the first SetupService call.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szWebServiceURL As String, ByVal iRoomsWebServiceTimeout As Integer, ByVal bDisableKeepAliveOnWebServices As Boolean, ByVal bSendDataInChunksOnWebServices As Boolean)

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        URL = szWebServiceURL
        WebServiceTimeout = iRoomsWebServiceTimeout
        ' The flag passed in disables keep-alive, so it is inverted here: True becomes
        ' KeepAliveService = False.
        KeepAliveService = Not bDisableKeepAliveOnWebServices
        SendChunked = bSendDataInChunksOnWebServices

    End Sub

#End Region

End Class

#End Region
