''' <summary>The keys of the main menu keyboards (a table of the keyboard key columns).</summary>
Public Class cMainMenuKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("MainMenuKeybDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMainMenuKeyboard, .Description = "Main Menu Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

End Class
