''' <summary>
''' Card swipe read through a Verifone PED on a serial port: raises the card data read, the PED's
''' progress messages, its cancel key and its timeout.
''' </summary>
Public Class cMagSwipeVerifonePort

    Public Class MagSwipeEventArgs
        Inherits EventArgs
        ''' <summary>The card's track data as the PED sent it.</summary>
        Public Property CardString As String = String.Empty

        Public Sub New(ByVal szCardString As String)
            CardString = szCardString
        End Sub
    End Class

    Public Class ProgressMessageEventArgs
        Inherits EventArgs
        Public Property MessageString As String = String.Empty

        Public Sub New(ByVal szMessage As String)
            MessageString = szMessage
        End Sub
    End Class

    Public Event OnCardDataRecieved(ByVal sender As Object, ByVal e As MagSwipeEventArgs)
    Public Event OnProgressMessageRecieved(ByVal sender As Object, ByVal e As ProgressMessageEventArgs)
    Public Event OnPedCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnPedTimeout(ByVal sender As Object, ByVal e As System.EventArgs)

End Class
