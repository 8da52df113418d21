Imports CustomControl

Public Class InputBoxTests
    ''' <summary>Types a character into the box's entry as the keyboard does; True when the box keeps it out.</summary>
    Private Shared Function KeptOut(ByVal objBox As InputBox, ByVal chKey As Char) As Boolean
        Dim objEntry As TextBox = objBox.Controls.OfType(Of TextBox)().First()
        Dim e As New KeyPressEventArgs(chKey)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(objEntry, {e})
        Return e.Handled
    End Function

    <Fact>
    Public Sub SwipeAndDallasFiltersKeepReaderCharactersOut()
        Using objBox As New InputBox With {.SwipeCardFilterEnabled = True, .PopupType = InputBox.MaskOptions.Numbers_Only}
            Assert.False(KeptOut(objBox, "5"c))
            ' A swipe's digits are kept out with its sentinels, up to the Enter that ends it.
            Assert.True("%B1234^A?;1234=99?".All(Function(ch) KeptOut(objBox, ch)))
        End Using
        Using objBox As New InputBox With {.DallasFilterEnabled = True, .PopupType = InputBox.MaskOptions.AlphaNumeric}
            Assert.False(KeptOut(objBox, "A"c))
            Assert.False(KeptOut(objBox, "7"c))
            Assert.True(KeptOut(objBox, "["c))
        End Using
    End Sub
End Class
