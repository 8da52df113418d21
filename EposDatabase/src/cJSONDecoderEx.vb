Public Class cJSONDecoderEx
End Class
