' Declares enums and small result types used with the loyalty records: scheme kinds, transaction
' and line types, value types, customer search types and update modes. Loyalty.SpendResult and
' Loyalty.TransDetails type fields with eNumValueType and eNumTransLineTypes from here.
Namespace PosLinkLoyaltyWebService

    Public Class cGetBopzyAdjustmentCodeResult

        Public m_bError As Boolean
        Public m_lAdjustmentNo As Long
    End Class

    Public Class cGivexProcResult
    End Class

    Public Class cPosLinkGetCustomerCardsResult
    End Class

    Public Enum eCustomerSearchType
        eAll
        eCustomerMembership
        eLedger
        eNewCust
        eNewCustomer
        ePlayLinkNo
        ePMS_CardInfo
        Telephone
        BySiteAndCustomerID
        SearchByPhoneNo
        eNetLoyaltyCustomer
    End Enum

    Public Enum eNumMandatoryType
        Client
    End Enum

    Public Enum eNumSchemeType
        Matrix
        SB360
        SpentToPoints
        TPS
        Unknown
        eBarcodeReduction
        eCash
        eCashFreeSpend
        eDays
        eMultiStampSchemeType
        eNoLoyaltyScheme
        eNone
        ePMS
        ePoints
        eRewardPoints
        eSchemeCentral
        eSpend_over_X
        eStamps
        eStreet_cred_Points
    End Enum

    Public Enum eNumTransLineTypes
        GOODS
        ltlNeg
        ltlPayment
        ltlPlu
        ltlVoucher
    End Enum

    Public Enum eNumTransType
        eEmployeeRewards
        eSale
        Used
        Redeem
        eBetweenCards
        eError
    End Enum

    ''' <summary>
    ''' Implicitly numbered from 0, so eCreditCash is the default of
    ''' Loyalty.SpendResult.m_eValueType.
    ''' </summary>
    Public Enum eNumValueType
        eCreditCash
        eCreditPoints
        eMoney
        Points
        eCash
        ePoints
    End Enum

    ''' <summary>
    ''' Values are explicit from 0 to 12 with no shared numbers, so each name maps to exactly one
    ''' value, and eNone (0) is the default.
    ''' </summary>
    Public Enum eUpdateMode
        eNone = 0
        ADD = 1
        eAddNewCustomer = 2
        eCustomer = 3
        Edit = 4
        eEditCustomer = 5
        eEFTPOSUpdate = 6
        eFullUpdate = 7
        eNormal = 8
        eUpdate = 9
        NewCustomer = 10
        eCustomerAddEdit = 11
        eInsert = 12
    End Enum

End Namespace
