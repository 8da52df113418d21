Public Class cWaitingList

    Public Class cWaitingListRec

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eSMSStatus
            None
        End Enum

    End Class

End Class
