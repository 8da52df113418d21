''' <summary>The keys of the main menu keyboards (a table of the keyboard key columns).</summary>
Public Class cMainMenuKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("MainMenuKeybDet")
    End Sub

End Class
