''' <summary>The sections of the PLU option lists: a titled group of option buttons with its look and counters.</summary>
Public Class cCondimentOptionsSections
    Inherits cRecordset

    Public Class cCondimentOptionsSectionsRec

        Public m_lOffset As Long
        Public m_lSectionNo As Long
        Public m_szDescription As String = String.Empty
        Public m_lFreeItems As Long
        ''' <summary>Flags1 bit 1: the section counts the items chosen in it.</summary>
        Public Property UseSectionCounters As Boolean
        ''' <summary>Flags1 bit 2: the section's number is output when the choice changes.</summary>
        Public Property OutPutNoWhenChanging As Boolean

        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_lSectionNo = objRs.LongValue("SectionNo")
            m_szDescription = objRs.StringValue("Description")
            m_lFreeItems = objRs.LongValue("FreeItems")
            cRecordset.ConvertDecimalToFlag(objRs.LongValue("Flags1"), UseSectionCounters, OutPutNoWhenChanging)
        End Sub

    End Class

    Public Sub New()
        MyBase.New("CondimentOptionsSections")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPLUOptions, .Description = "PLU Option Sections", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>A colour column of the current row (kept as its ARGB number).</summary>
    Public Function ColourValue(ByVal szField As String) As Color
        Return Color.FromArgb(IntValue(szField))
    End Function

    ''' <summary>Deletes the sections of option list lOffset.</summary>
    Public Function DeleteDet(ByVal lOffset As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE Offset=@p0", False, lOffset)
    End Function

    ''' <summary>Opens the sections of option list lOffset in section order (read only); False when the read fails.</summary>
    Public Function FindList(ByVal lOffset As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE Offset=@p0 ORDER BY SectionNo", True, lOffset)
    End Function

End Class
