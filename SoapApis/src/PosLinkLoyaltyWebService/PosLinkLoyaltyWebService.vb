Namespace PosLinkLoyaltyWebService

    Public Class cEmployeeSearchField
    End Class

    Public Class cGetBopzyAdjustmentCodeResult

        Public m_bError As Boolean
        Public m_lAdjustmentNo As Long
    End Class

    Public Class cSmallEmployeeRec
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
    End Enum

    Public Enum eNumTransLineTypes
        GOODS
    End Enum

    Public Enum eNumTransType
        eEmployeeRewards
        eSale
        Used
    End Enum

    Public Enum eNumValueType
        eCreditCash
        eCreditPoints
        eMoney
        Points
    End Enum

    Public Enum eUpdateMode
        ADD
        eAddNewCustomer
        eCustomer
        Edit
        eEditCustomer
        eEFTPOSUpdate
        eFullUpdate
        eNone
        eNormal
        eUpdate
    End Enum

End Namespace
