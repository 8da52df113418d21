Public Class cExternalDeviceRoomComms

    Public Class cRoomResult

        Public Class cRoomGuest
        End Class

    End Class

End Class
