Public Class cFunctionBarDet
    Inherits cRecordset

    Public Enum eFunctionBarTypes
        eFunctionBar
        eGENERAL
        eMainFunctionBar
        ePluCondiment
        eSalesMode
        eTablePlan_Default
        FloorPlan
        ftOther
        ftSmallDeviceMainFunctionBar
        ftSmallDeviceSecondFunctionBar_F2
        ftStandardKeyboard
        PaymentScreen
        QuickKeys
        Sales
        SalesMode
        TablePlan
    End Enum

End Class
