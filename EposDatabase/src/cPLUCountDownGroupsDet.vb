''' <summary>The PLUs of the countdown groups (PLUCountDownGroupsDet table: Offset the group, PluNo), a PLU in one group at most.</summary>
Public Class cPLUCountDownGroupsDet
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPLUCountDownGroupsDetRec)(Function() New cPLUCountDownGroupsDet, Function(objRec) objRec.m_lPluNo, Sub(objRec, objRs) objRec.initFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PLUCountDownGroupsDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPLUCountDownGroups, .Description = "PLU Count Down Group PLUs", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The countdown group a PLU belongs to, 0 when none.</summary>
    Public Shared Function FindGroupForPLU(ByVal lPluNo As Long) As Long
        Dim objRec As cPLUCountDownGroupsDetRec = m_objCache.Find(lPluNo)
        If objRec Is Nothing Then Return 0
        Return objRec.m_lOffset
    End Function

End Class
