''' <summary>
''' Declares the events the raw keyboard reader raises and roots its two event argument classes on
''' EventArgs.
''' </summary>
Public Class cRawKeyboardInput

    Public Event KeyPressed(sender As Object, e As cRawKeyboardInput.KeyControlEventArgs)
    Public Event OnBuffer(ByVal sender As Object, ByVal e As cRawKeyboardInput.KeyBufferEventArgs)

    Public Class KeyBufferEventArgs
        Inherits EventArgs
    End Class

    Public Class KeyControlEventArgs
        Inherits EventArgs
    End Class

End Class
