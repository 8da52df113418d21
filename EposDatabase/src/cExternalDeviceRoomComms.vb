Public Class cExternalDeviceRoomComms

    Public Class cOpenPortResult
    End Class

    Public Class cPostToRoomResult

        Public Class cFolioResult
        End Class

    End Class

    Public Class cRoomResult

        Public Class cRoomGuest
        End Class

    End Class

End Class
