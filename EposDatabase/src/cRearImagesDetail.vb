Public Class cRearImagesDetail

    Public Class cRearImagesDetailRec
    End Class

End Class
