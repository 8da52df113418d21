''' <summary>The adjustments of each membership scheme, by scheme offset and line.</summary>
Public Class cMembershipSchemesAdjustments
    Inherits cRecordset

    ''' <summary>
    ''' One adjustment line. m_lOffset matches the owning scheme's m_lOffset, and m_lLineNum sets
    ''' its place in the list.
    ''' </summary>
    Public Class cMembershipSchemesAdjustmentsRec

        Public m_lAdjustmentNo As Long
        Public m_lOffset As Long
        Public m_lLineNum As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_lLineNum = objRs.LongValue("LineNum")
            m_lAdjustmentNo = objRs.LongValue("AdjustmentNo")
        End Sub

    End Class

    Public Sub New()
        MyBase.New("MembershipSchemesAdjustments")
        ' Shares eProgramMembershipSchemes with the schemes table and is marked LinkedItem. Unlike
        ' the schemes, it has no SetupForm and no CanDelete or CanAddTo.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMembershipSchemes, .Description = "Membership Scheme Adjustments", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

End Class
