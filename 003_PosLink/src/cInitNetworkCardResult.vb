' Reports what a network card search found: the IP details and the flags for no interfaces, card
' found or no addresses. It also carries the chosen interface's name and operational status.
Imports EposDatabase.AdapterInfo.IPInfo

Public Class cInitNetworkCardResult
    Public m_objIPInfo As cIPInfoRec
    Public m_bNoInterfaces As Boolean
    Public m_bCardFound As Boolean
    Public m_bNoIpAddressesDetected As Boolean
    Private m_eStatus As cInterfaceInfoRec.eOperationalStatus
    Private m_szInterFaceName As String

    Property InterFaceName() As String
        Get
            ' Returns empty rather than Nothing, so callers can compare or display the name
            ' directly.
            If m_szInterFaceName Is Nothing Then Return String.Empty
            Return m_szInterFaceName
        End Get
        Set
            m_szInterFaceName = Value
        End Set
    End Property

    Property Status() As cInterfaceInfoRec.eOperationalStatus
        Get
            Return m_eStatus
        End Get
        Set
            m_eStatus = Value
        End Set
    End Property
End Class
