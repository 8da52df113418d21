Public Class cAdjustments
    Inherits cRecordset

    Public Class cAdjustmentSort

        Public Enum eSortOrder
            Priority
        End Enum

    End Class

    Public Enum enumBOGOFTriggerSource
        eSSTAddCardPoints
    End Enum

End Class
