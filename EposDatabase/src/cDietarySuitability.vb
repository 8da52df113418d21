''' <summary>The dietary suitabilities a PLU can carry (offset, description, short name, icon, thumbnail, tooltip).</summary>
Public Class cDietarySuitability
    Inherits cRecordset

    Public Sub New()
        MyBase.New("DietarySuitability")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramDietarySuitability, .Description = "Dietary Suitability", .SetupForm = "frmDietarySuitability", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

End Class
