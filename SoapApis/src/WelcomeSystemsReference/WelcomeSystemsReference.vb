Namespace WelcomeSystemsReference

    Public Class ArrayOfProfilesTypeProfileInfoProfileInfo
    End Class

    Public Class ArrayOfRoomStaysTypeRoomStayRoomStay
    End Class

    Public Class CustomerType
    End Class

    Public Class EmployeeInfoType
    End Class

    Public Class ErrorsType
    End Class

    Public Class GetConfigInfoRequest

        Public RequestElements As GetConfigInfoRequestElement
        Public RequestHeader As RequestHeader
    End Class

    Public Class GetConfigInfoRequestElement
    End Class

    Public Class GetConfigInfoResponse
    End Class

    Public Class GetTransactionRequest

        Public RequestHeader As RequestHeader
        Public TransactionGUID As String
    End Class

    Public Class GetTransactionResponse
    End Class

    Public Class HTNG_ChargePostingRQ

        Public POS As SourceType
        Public Posting As HTNG_ChargePostingRQPosting
        Public PropertyInfo As HTNG_RequestBaseTypePropertyInfo
    End Class

    Public Class HTNG_ChargePostingRQPosting

        Public CashierInfo As EmployeeInfoType
        Public RevenueCenter As HTNG_ChargePostingRQPostingRevenueCenter
        Public TotalPostingAmount As HTNG_ChargePostingRQPostingTotalPostingAmount
        Public Transaction As HTNG_ChargePostingRQPostingTransaction
        Public Void As Boolean
    End Class

    Public Class HTNG_ChargePostingRQPostingRevenueCenter

        Public Terminal As HTNG_ChargePostingRQPostingRevenueCenterTerminal
    End Class

    Public Class HTNG_ChargePostingRQPostingRevenueCenterTerminal
    End Class

    Public Class HTNG_ChargePostingRQPostingTotalPostingAmount

        Public Amount As Double
        Public CurrencyCode As String
    End Class

    Public Class HTNG_ChargePostingRQPostingTransaction

        Public Covers As Long
        Public Table As Long
    End Class

    Public Class HTNG_ChargePostingRS
    End Class

    Public Class HTNG_RequestBaseTypePropertyInfo

        Public HotelCodeContext As String
    End Class

    Public Class HTNG_RevenueDetailItemType
    End Class

    Public Class HTNG_RevenueDetailType
    End Class

    Public Class HotelReservationType
    End Class

    Public Class MenuItemDefinition
    End Class

    Public Class OTA_PingRQ
    End Class

    Public Class OTA_PingRS
    End Class

    Public Class OTA_ReadRQ

        Public POS As SourceType
    End Class

    Public Class OTA_ReadRQReadRequests
    End Class

    Public Class OTA_ReadRQReadRequestsHotelReadRequest

        Public Verification As VerificationType
    End Class

    Public Class OTA_ResRetrieveRS
    End Class

    Public Class OTA_ResRetrieveRSReservationsList
    End Class

    Public Class PersonNameType
    End Class

    Public Class RequestHeader

        Public InterfaceVersion As String
    End Class

    Public Class RequestResult
    End Class

    Public Class ResGuestType
    End Class

    Public Class RoomTypeType
    End Class

    Public Class SourceType
    End Class

    Public Class SourceTypeRequestorID
    End Class

    Public Class SuccessType
    End Class

    Public Class TPA_ExtensionsType
    End Class

    Public Class TenderDefinition
    End Class

    Public Class UniqueID_Type
    End Class

    Public Class VerificationType

        Public TPA_Extensions As TPA_ExtensionsType
    End Class

End Namespace
