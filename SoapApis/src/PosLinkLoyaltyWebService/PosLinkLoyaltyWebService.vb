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
    End Enum

End Namespace
