Namespace KxRoomsReference

    Public Class BedroomOccupant

        Public EventTitle As String
        Public PersonName As String
    End Class

    Public Class BedroomOccupants
    End Class

    Public Enum KxError
        NoError = 0
        None = 0
    End Enum

    Public Class KxResult
    End Class

End Namespace
