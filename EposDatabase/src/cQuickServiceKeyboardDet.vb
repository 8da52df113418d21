''' <summary>The keys of the quick service keyboards (QuickServiceKeyboardDet table, the columns of KeyboardDet).</summary>
Public Class cQuickServiceKeyboardDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("QuickServiceKeyboardDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.QuickServiceKeys, .Description = "Quick Service Keys", .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.BottomKeyboard, .Description = "Quick Service Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

End Class
