''' <summary>The rewards of each stamp card (Offset, StampPos, Adjustment).</summary>
Public Class cLoyaltyStampCardRewards
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableListCache(Of cLoyaltyStampCardRewardsRec)(Function() New cLoyaltyStampCardRewards, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("LoyaltyStampCardRewards")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltyStampCards, .Description = "Loyalty Stamp Card Rewards", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The rewards of the stamp card.</summary>
    Public Function FindCache(ByVal lOffset As Long) As List(Of cLoyaltyStampCardRewardsRec)
        Return m_objCache.Find(lOffset)
    End Function

    ''' <summary>Marks the cached rewards changed (the stamp card's rows are being written).</summary>
    Public Sub ClearCache(ByVal lOffset As Long)
        m_objCache.Clear()
    End Sub

End Class
