''' <summary>The buttons of the PLU option lists: each by list, section, row and button number, with the PLU it sells and its look.</summary>
Public Class cCondimentOptionsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("CondimentOptionsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPLUOptions, .Description = "PLU Option Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>A colour column of the current row (kept as its ARGB number).</summary>
    Public Function ColourValue(ByVal szField As String) As Color
        Return Color.FromArgb(IntValue(szField))
    End Function

    ''' <summary>Deletes the keys of option list lOffset.</summary>
    Public Function DeleteDet(ByVal lOffset As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE Offset=@p0", False, lOffset)
    End Function

    ''' <summary>Opens the buttons of a section of option list lOffset by row and button (read only); False when the read fails.</summary>
    Public Function FindSection(ByVal lOffset As Long, ByVal lSectionNo As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE Offset=@p0 AND SectionNo=@p1 ORDER BY RowNo, ButtonNo", True, lOffset, lSectionNo)
    End Function

End Class
