Public Class cPostToRoomData
End Class
