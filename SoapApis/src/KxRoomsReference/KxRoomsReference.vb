' Holds a lookup of room occupants: BedroomOccupants pairs a KxErrorDetail with an occupant array
' that stays Nothing until it is filled.
Namespace KxRoomsReference

    Public Class BedroomOccupant

        Public AllowBarPosting As Boolean
        Public EventModuleID As Integer
        Public EventTitle As String
        Public PersonID As Integer
        Public PersonName As String
        Public RoomName As String
    End Class

    Public Class BedroomOccupants
        Public [Error] As KxErrorDetail
        Public Results As BedroomOccupant()
    End Class

    Public Class KxErrorDetail
        Public ErrorCode As KxError
        Public ErrorText As String
    End Class

    Public Enum KxError
        ''' <summary>
        ''' NoError and None are both 0, so either name tests for a cleared code.
        ''' </summary>
        NoError = 0
        None = 0
    End Enum

    Public Class KxResult

        Public ErrorCode As KxError
        Public ErrorText As String
    End Class

End Namespace
