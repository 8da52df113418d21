''' <summary>The dietary suitabilities of the PLUs (PLUDietarySuitability table: Plu, Offset the suitability, ContainsDietarySuitability, IsDietarySuitabilityPresent).</summary>
Public Class cPLUDietarySuitability
    Inherits cRecordset

    ''' <summary>
    ''' Binds the recordset to PLUDietarySuitability and keys offsets on the Plu column, while each
    ''' row's own Offset names the suitability.
    ''' </summary>
    Public Sub New()
        MyBase.New("PLUDietarySuitability")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Dietary Suitability", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Plu"
    End Sub

    Public Class cPLUDietarySuitabilityRec

        Public m_bIsDietarySuitabilityPresent As Boolean
        Public m_lOffset As Long
        Public m_szContainsDietarySuitability As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_szContainsDietarySuitability = objRs.StringValue("ContainsDietarySuitability")
            ' Read as a Boolean, unlike the allergens table's presence column, which holds text.
            m_bIsDietarySuitabilityPresent = objRs.BoolValue("IsDietarySuitabilityPresent")
        End Sub

    End Class

End Class
