''' <summary>The keys of the programming keyboards (ProgramKeybDet table, the columns of KeyboardDet).</summary>
Public Class cProgramKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("ProgramKeybDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramProgramKeyboard, .Description = "Program Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

End Class
