Namespace Loyalty

    Public Class AddCustomerResult
    End Class

    Public Class AddEmployeeTransactionResult
    End Class

    Public Class AddStampsResult
    End Class

    Public Class AddressResult
    End Class

    Public Class CardRec
    End Class

    Public Class CodesRec
    End Class

    Public Class CustomerSearchRec
    End Class

    Public Class CustomerSearchResult
    End Class

    Public Class CustomerTransactionDetail
    End Class

    Public Class CustomerTransactionHeader
    End Class

    Public Class EmployeeAdjustmentRulesRec
    End Class

    Public Class EmployeeSearchField
    End Class

    Public Class EmployeeSearchResult
    End Class

    Public Class GetCodesResult
    End Class

    Public Class GetCustomerTransactionItemsResult
    End Class

    Public Class GetCustomerTransactionsDetailResult
    End Class

    Public Class GetCustomerTransactionsResult
    End Class

    Public Class GetCylanixAdjustmentCodeResult
    End Class

    Public Class GetEmployeeDetailsResult
    End Class

    Public Class GetGivexPromoCodesResult
    End Class

    Public Class GetMandatoryFieldsResult
    End Class

    Public Class GivexPromoCode
    End Class

    Public Class LoyaltyBonusRewardRec
    End Class

    Public Class MandatoryFieldsRec
    End Class

    Public Class MediaRestrictionRec
    End Class

    Public Class RedeemStruct
    End Class

    Public Class RenewLoyaltyCardResult
    End Class

    Public Class ReverseRenewLoyaltyCardResult
    End Class

    Public Class SearchOptions
    End Class

    Public Class ServiceCallResult
    End Class

    Public Class ServiceTestResult
    End Class

    Public Class SmallEmployeeRec
    End Class

    Public Class SpendResult
    End Class

    Public Class TextItem
    End Class

    Public Class TransDetails
    End Class

    Public Class TransHeader
    End Class

    Public Class UseStampResult
    End Class

    Public Enum eNumErrorStatus
        eStatusOK
        NoError
        NumErrOK
        Success
    End Enum

    Public Enum eNumTransLineTypes
        ltlNeg
        ltlPayment
        ltlPlu
        ltlVoucher
    End Enum

    Public Enum eNumValueType
        eCash
        ePoints
    End Enum

    Public Enum ePeriodType
        eAfterLastOccurance
        ePreAndPostPurchase
        ePrePurchase
        eSinceMidnight
    End Enum

End Namespace
