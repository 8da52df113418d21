Public Class cJSONDecoderEx

    Public Class cRecordObject
    End Class

End Class
