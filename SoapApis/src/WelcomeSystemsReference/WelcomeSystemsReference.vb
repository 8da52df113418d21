Namespace WelcomeSystemsReference

    Public Class ArrayOfProfilesTypeProfileInfoProfileInfo
        Public Profile As ProfileType
        Public UniqueID As UniqueID_Type()
    End Class

    Public Class ArrayOfRoomStaysTypeRoomStayRoomStay
        Public RoomTypes As RoomTypeType()
    End Class

    Public Enum ConfigInfoRequestType
        ItemCodes
        Tender
    End Enum

    Public Class CustomerType
        Public PersonName As PersonNameType()
    End Class

    Public Class EmployeeInfoType
        Public EmployeeId As String
        Public EmployeeTitle As String
    End Class

    Public Class ErrorType
        Public Code As String
        Public Status As String
        Public Value As String
    End Class

    Public Class ErrorsType
        Public [Error] As ErrorType()
    End Class

    Public Class GetConfigInfoRequest
        Public RequestElements As GetConfigInfoRequestElement()
        Public RequestHeader As RequestHeader
    End Class

    Public Class GetConfigInfoRequestElement
        Public InfoType As ConfigInfoRequestType
    End Class

    Public Class GetConfigInfoResponse
        Public MenuItems As MenuItemDefinition()
        Public Tenders As TenderDefinition()
    End Class

    Public Class GetTransactionRequest
        Public LocationRef As String
        Public RequestHeader As RequestHeader
        Public RevenueCenterRef As String
        Public TransactionGUID As String
    End Class

    Public Class GetTransactionResponse
        Public Result As RequestResult
    End Class

    Public Class HTNG_ChargePostingRQ
        Public EchoToken As String
        Public POS As SourceType()
        Public Posting As HTNG_ChargePostingRQPosting
        Public PropertyInfo As HTNG_RequestBaseTypePropertyInfo
        Public Target As HTNG_RequestBaseTypeTarget
        Public TimeStamp As Date
        Public Version As Decimal
    End Class

    Public Class HTNG_ChargePostingRQPosting
        Public CashierInfo As EmployeeInfoType
        Public ID As String
        Public RevenueCenter As HTNG_ChargePostingRQPostingRevenueCenter
        Public TotalPostingAmount As HTNG_ChargePostingRQPostingTotalPostingAmount
        Public Transaction As HTNG_ChargePostingRQPostingTransaction
        Public Void As Boolean
    End Class

    Public Class HTNG_ChargePostingRQPostingRevenueCenter
        Public Description As String
        Public Terminal As HTNG_ChargePostingRQPostingRevenueCenterTerminal
    End Class

    Public Class HTNG_ChargePostingRQPostingRevenueCenterTerminal
        Public ID As String
    End Class

    Public Class HTNG_ChargePostingRQPostingTotalPostingAmount
        Public Amount As Double
        Public CurrencyCode As String
        Public DecimalPlaces As Integer
    End Class

    Public Class HTNG_ChargePostingRQPostingTransaction
        Public Covers As Long
        Public RevenueDetails As HTNG_RevenueDetailType()
        Public Table As Long
        Public Tenders As HTNG_RevenueDetailType()
    End Class

    ''' <summary>
    ''' The answer: Items holds an ErrorsType, a SuccessType, or both.
    ''' </summary>
    <System.Xml.Serialization.XmlInclude(GetType(ErrorsType)), System.Xml.Serialization.XmlInclude(GetType(SuccessType))>
    Public Class HTNG_ChargePostingRS
        Public Items As Object()
    End Class

    Public Class HTNG_RequestBaseTypePropertyInfo
        Public HotelCode As String
        Public HotelCodeContext As String
    End Class

    Public Enum HTNG_RequestBaseTypeTarget
        Test
        Production
    End Enum

    Public Class HTNG_RevenueDetailItemType
        Public Amount As Decimal
        Public AmountSpecified As Boolean
        Public CurrencyCode As String
        Public DecimalPlaces As Integer
        Public Description As String
        Public FolioIDs As String()
        Public GuestViewable As Boolean
        Public PMSRevenueCode As String
        Public TransactionDate As Date
        Public TransactionDateSpecified As Boolean
    End Class

    Public Class HTNG_RevenueDetailType
        Public Account As UniqueID_Type
        Public Amount As Decimal
        Public AmountSpecified As Boolean
        Public CurrencyCode As String
        Public DecimalPlaces As Integer
        Public Description As String
        Public FolioIDs As String()
        Public GuestViewable As Boolean
        Public PMSRevenueCode As String
        Public RevenueDetailItems As HTNG_RevenueDetailItemType()
        Public TransactionDate As Date
        Public TransactionDateSpecified As Boolean
        Public TransactionTime As Date
        Public TransactionTimeSpecified As Boolean
    End Class

    Public Class HotelReservationType
        Public ResGuests As ResGuestType()
        Public RoomStays As ArrayOfRoomStaysTypeRoomStayRoomStay()
        Public TPA_Extensions As TPA_ExtensionsType
    End Class

    Public Class MenuItemDefinition
        Public idRef As String
        Public Name As TextDefinition()
    End Class

    Public Class OTA_PingRQ
    End Class

    Public Class OTA_PingRS
    End Class

    Public Class OTA_ReadRQ
        Public EchoToken As String
        Public POS As SourceType()
        Public ReadRequests As OTA_ReadRQReadRequests
        Public Target As OTA_ReadRQTarget
        Public TimeStamp As Date
        Public Version As Decimal
    End Class

    <System.Xml.Serialization.XmlInclude(GetType(OTA_ReadRQReadRequestsHotelReadRequest))>
    Public Class OTA_ReadRQReadRequests
        Public Items As Object()
    End Class

    Public Class OTA_ReadRQReadRequestsHotelReadRequest
        Public Verification As VerificationType
    End Class

    Public Enum OTA_ReadRQTarget
        Test
        Production
    End Enum

    <System.Xml.Serialization.XmlInclude(GetType(ErrorsType)), System.Xml.Serialization.XmlInclude(GetType(SuccessType)), System.Xml.Serialization.XmlInclude(GetType(OTA_ResRetrieveRSReservationsList))>
    Public Class OTA_ResRetrieveRS
        Public Items As Object()
    End Class

    <System.Xml.Serialization.XmlInclude(GetType(HotelReservationType))>
    Public Class OTA_ResRetrieveRSReservationsList
        Public Items As Object()
    End Class

    Public Class PersonNameType
        Public GivenName As String()
        Public NamePrefix As String()
        Public Surname As String
    End Class

    Public Class ProfileType
        Public Customer As CustomerType
    End Class

    Public Class RequestHeader
        Public ApplicationName As String
        Public InterfaceVersion As String
    End Class

    Public Class RequestResult
    End Class

    Public Class ResGuestType
        Public Profiles As ArrayOfProfilesTypeProfileInfoProfileInfo()
    End Class

    Public Class RoomTypeType
        Public RoomID As String
        Public RoomType As String
        Public RoomTypeCode As String
    End Class

    Public Class SourceType
        Public RequestorID As SourceTypeRequestorID
        Public TerminalID As String
    End Class

    Public Class SourceTypeRequestorID
        Public ID As String
        Public Type As String
    End Class

    Public Class SuccessType
    End Class

    Public Class TPA_ExtensionsType
        Public Any As System.Xml.XmlElement()
    End Class

    Public Class TenderDefinition
        Public idRef As String
        Public Name As TextDefinition()
    End Class

    Public Class TextDefinition
        Public ISOCode As String
        Public Text As String
    End Class

    Public Class UniqueID_Type
        Public ID As String
        Public Type As String
    End Class

    Public Class VerificationType
        Public TPA_Extensions As TPA_ExtensionsType
    End Class

End Namespace
