''' <summary>The stamp cards each loyalty scheme offers (SchemeNo, LoyaltyStampOffset).</summary>
Public Class cLoyaltySchemeStampOffers
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableListCache(Of cLoyaltySchemeStampOffersRec)(Function() New cLoyaltySchemeStampOffers, Function(objRec) objRec.m_lSchemeNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("LoyaltySchemeStampOffers")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltySchemes, .Description = "Loyalty Scheme Stamp Offers", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "SchemeNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The stamp cards the scheme offers.</summary>
    Public Function FindCache(ByVal lSchemeNo As Long) As List(Of cLoyaltySchemeStampOffersRec)
        Return m_objCache.Find(lSchemeNo)
    End Function

    ''' <summary>Marks the cached offers changed (the scheme's rows are being written).</summary>
    Public Sub ClearCache(ByVal lSchemeNo As Long)
        m_objCache.Clear()
    End Sub

End Class
