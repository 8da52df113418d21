Public Class cOptionsRec

    Public Enum eAllergenAndDietarySuitabilityMethod
        cbCheckboxes
        cbRadio
        DietaryRequirements
        eBits
        EPOS_0
        eRequirements
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eEmailReceiptType
        None
    End Enum

    Public Enum eEmbeddedBarCodeType
        Price
        Weight
    End Enum

    Public Enum eFeedBackIDType
        eNone
        CustomerFeedBack
        eGetFeedBackIDFromOnline
        eSystemGenerated
        Off
        TransactionRef
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eJournalDisplay
        None
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eNumReceiptTaxFormat
        None
    End Enum

    <Flags> Public Enum eNumWebOrderFlags
        AutoSetDeliveryCollected = 1
        eWebOrderKP = 2
        eWebOrderKP1 = 4
        eWebOrderKP2 = 8
        eWebOrderNotKP = 16
        mContinousStock = 32
        PrintReceiptOnWebOrderAcceptance = 64
    End Enum

    Public Enum ePrintAlign
        CentreAlign
        LeftAlign
        RightAlign
    End Enum

    Public Enum eReceiptPrintSystem
        MajorGroups
        PrimaryGroups
        SalesGroups
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eTaxCalcSystem
        None
    End Enum

    Public Enum eWebOrdersType
        eNone
        eCollection
        eDelivery
    End Enum

    Public Enum eWIFIManagementSystem
        eSignalChecker
    End Enum

End Class
