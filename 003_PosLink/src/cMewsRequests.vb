''' <summary>
''' Requests to the Mews rooms system: guests in a room, posting a bill to a room or an outlet,
''' and the services, outlets and charge codes that the room site setup offers.
''' </summary>
Public Class cMewsRequests
    Implements IDisposable

#Region "Records"
    ''' <summary>A Mews service, offered as the room site's area ID.</summary>
    Public Class cServiceRecord
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    Public Class cGetServicesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords As cServiceRecord()
    End Class

    ''' <summary>A Mews outlet, offered as the room site's site ID.</summary>
    Public Class cOutLetRecord
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    Public Class cChargeCodeRec
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    Public Class cGetChargeCodesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrChargeCodes As cChargeCodeRec()
    End Class

    ''' <summary>
    ''' One line of a bill. m_szType is "Revenue" or "Payment" on an outlet bill; m_dTaxRate is a
    ''' fraction (0.2 for 20%).
    ''' </summary>
    Public Class cMewsItem
        Public m_szType As String = String.Empty
        Public m_szName As String = String.Empty
        Public m_iUnitCount As Integer
        Public m_dAmount As Double
        Public m_dTaxRate As Double
        Public m_dtConsumedUtc As Date
        Public m_szAccountingCategoryId As String = String.Empty
    End Class

    Public Class cPostToRoomResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>The reservation a guest stays under.</summary>
    Public Class cReservationRec
        Public m_szId As String = String.Empty
        Public m_szCustomerID As String = String.Empty
    End Class

    Public Class cCustomersRec
        Public m_szRoomNumber As String = String.Empty
        Public m_szTitle As String = String.Empty
        Public m_szFirstName As String = String.Empty
        Public m_szLastName As String = String.Empty
        Public m_objReservation As cReservationRec

        Public ReadOnly Property GuestName As String
            Get
                Return EposDatabase.cUtilities.FormatName(m_szTitle, m_szFirstName, m_szLastName)
            End Get
        End Property
    End Class

    Public Class cGetRoomGuestsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords As cCustomersRec()
    End Class
#End Region

#Region "Member Variables"
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_szURL As String = String.Empty
    Private m_iTimeOut As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeout As Integer,
                   ByVal bDisableKeepAliveOnWebServices As Boolean,
                   ByVal bSendDataInChunksOnWebServices As Boolean,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szLocation As String,
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szURL = szURL
        m_iTimeOut = iTimeout
        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szLocation = szLocation
        m_szVersionString = szVersionString

        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
    End Sub

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            m_objWebRequests = Nothing
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
