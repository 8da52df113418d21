''' <summary>The keys of the reports keyboards (ReportsKeybDet table, the columns of KeyboardDet).</summary>
Public Class cReportsKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("ReportsKeybDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramReportsKeyboard, .Description = "Report Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

End Class
