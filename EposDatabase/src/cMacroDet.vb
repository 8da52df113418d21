''' <summary>The lines of the macros: by macro and line number, the kind of key and what it presses.</summary>
Public Class cMacroDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("MacroDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMacros, .Description = "Macro Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "MacroNo"
    End Sub

End Class
