''' <summary>The card number ranges of the loyalty schemes: a card in a range belongs to its scheme.</summary>
Public Class cLoyaltySchemeCardRange
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableListCache(Of cLoyaltySchemeCardRangeRec)(Function() New cLoyaltySchemeCardRange, Function(objRec) 0L, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("LoyaltySchemeCardRange")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltySchemes, .Description = "Loyalty Scheme Card Ranges", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "SchemeNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The first range that holds the card number, Nothing when none does or the number is not a whole number.</summary>
    Public Function GetSchemeFromCard(ByVal szCardNo As String) As cLoyaltySchemeCardRangeRec
        Dim lCardNo As Long
        If Not Long.TryParse(If(szCardNo, String.Empty).Trim(), lCardNo) Then Return Nothing
        Return m_objCache.Find(0L).FirstOrDefault(Function(objRec) objRec.Contains(lCardNo))
    End Function

End Class
