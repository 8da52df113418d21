''' <summary>The custom cash declaration lines: a description, the media it counts, and a factor or an entry by value.</summary>
Public Class cCustomCashDec
    Inherits cRecordset

    Public Sub New()
        MyBase.New("CustomCashDec")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramCustomCashDec, .Description = "Custom Cash Declaration", .SetupForm = "frmCustomCashDec", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "CustomCashNo"
    End Sub

End Class
