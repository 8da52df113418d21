''' <summary>The images of the rear screen image sets (RearImagesDetail table: Offset, LineNum, ImageName, DurationSeconds).</summary>
Public Class cRearImagesDetail
    Inherits cRecordset

    ''' <summary>
    ''' Binds the recordset to the RearImagesDetail table.
    ''' </summary>
    Public Sub New()
        MyBase.New("RearImagesDetail")
        ' Registers under the same program number as cRearImagesHead, but with no setup form of
        ' its own and without CanDelete or CanAddTo.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRearImages, .Description = "Rear Image Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Class cRearImagesDetailRec

        Public m_iDurationSeconds As Integer
        Public m_lOffset As Long
        Public m_szImageName As String = String.Empty
        Public m_iLineNum As Integer

        ''' <summary>
        ''' Reads the recordset's current row, so the caller must already have moved it onto a row.
        ''' </summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_iLineNum = objRs.IntValue("LineNum")
            m_szImageName = objRs.StringValue("ImageName")
            m_iDurationSeconds = objRs.IntValue("DurationSeconds")
        End Sub

    End Class

End Class
