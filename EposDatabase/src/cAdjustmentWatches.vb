''' <summary>
''' The AdjustmentWatches table: the requirement lines of each adjustment, kept in memory by
''' adjustment number.
''' </summary>
Public Class cAdjustmentWatches
    Inherits cRecordset

    ''' <summary>
    ''' Shared by every instance. It is built from the whole table on the first FindCache after a
    ''' clear, and dropped as a whole by RemoveCacheRec. Nothing here means the table must be read
    ''' again.
    ''' </summary>
    Private Shared m_colCache As Dictionary(Of Long, List(Of cAdjustmentWatchesItem))
    Private Shared ReadOnly m_objLock As New Object

    Public Sub New()
        MyBase.New("AdjustmentWatches")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAdjustments, .Description = "Adjustment Requirements", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "AdjustMentNo"
    End Sub

    ' The requirement lines of an adjustment in line order; Nothing when it has none.
    Public Function FindCache(ByVal lAdjustMentNo As Long) As List(Of cAdjustmentWatchesItem)
        SyncLock m_objLock
            If m_colCache Is Nothing Then
                m_colCache = New Dictionary(Of Long, List(Of cAdjustmentWatchesItem))
                ' Lines are appended in the order they are read, so ordering by AdjustMentNo and
                ' then LineNum leaves each adjustment's list in line order.
                Dim objRs As New cAdjustmentWatches With {.OrderBy = "AdjustMentNo, LineNum"}
                If objRs.Find(String.Empty, True) Then
                    Do While Not objRs.EOF
                        Dim objRec As New cAdjustmentWatchesItem
                        objRec.InitFromDatabase(objRs)
                        ' The first line read for an adjustment number creates its list, and later
                        ' lines with that number append to it.
                        If Not m_colCache.ContainsKey(objRec.m_lAdjustMentNo) Then m_colCache.Add(objRec.m_lAdjustMentNo, New List(Of cAdjustmentWatchesItem))
                        m_colCache(objRec.m_lAdjustMentNo).Add(objRec)
                        objRs.MoveNext()
                    Loop
                End If
                objRs.Close()
            End If
            Dim arrRet As List(Of cAdjustmentWatchesItem) = Nothing
            ' TryGetValue leaves arrRet as Nothing for an adjustment with no lines. Otherwise the
            ' list returned is the cache's own instance, not a copy.
            m_colCache.TryGetValue(lAdjustMentNo, arrRet)
            Return arrRet
        End SyncLock
    End Function

    ''' <summary>
    ''' Whatever key is passed, the whole cache is dropped under the same lock, so the next
    ''' FindCache reads the table again.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        SyncLock m_objLock
            m_colCache = Nothing
        End SyncLock
    End Sub

End Class
