' Holds the result of a room site ID lookup: the matching site detail record and its offset, the
' site and area IDs, and whether the lookup failed or the user cancelled. The string properties
' never return Nothing, so callers can use them without a null check.
Imports EposDatabase

Public Class cGetRoomSiteIdResult
    Public m_objRec As cRoomSiteIdsDetailRec
    Private m_szSiteID As String
    Public m_lRoomsSiteIdOffset As Long
    Private m_szAreaId As String
    Private m_bError As Boolean
    Private m_szError As String
    Private m_bUserCancel As Boolean

    ''' <summary>
    ''' Starts the error text as empty. The ErrorMessage getter maps Nothing to empty anyway, so
    ''' this only affects code that reads the field directly.
    ''' </summary>
    Public Sub New()
        m_szError = ""
    End Sub

    Property UserCanceled() As Boolean
        Get
            Return m_bUserCancel
        End Get
        Set
            m_bUserCancel = Value
        End Set
    End Property

    Property IsError() As Boolean
        Get
            Return m_bError
        End Get
        Set(Value As Boolean)
            m_bError = Value
        End Set
    End Property

    Property ErrorMessage() As String
        Get
            If m_szError Is Nothing Then Return String.Empty
            Return m_szError
        End Get
        Set(szValue As String)
            m_szError = szValue
        End Set
    End Property

    ''' <summary>
    ''' SiteId and AreaId stay empty until a caller sets them; no method here fills them from
    ''' m_objRec.
    ''' </summary>
    Property SiteId() As String
        Get
            If m_szSiteID Is Nothing Then Return String.Empty
            Return m_szSiteID
        End Get
        Set(szValue As String)
            m_szSiteID = szValue
        End Set
    End Property

    Property AreaId() As String
        Get
            If m_szAreaId Is Nothing Then Return String.Empty
            Return m_szAreaId
        End Get
        Set(szValue As String)
            m_szAreaId = szValue
        End Set
    End Property


End Class
