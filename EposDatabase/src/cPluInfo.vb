''' <summary>The notes and image of the PLUs (PluInfo table: PluNo, PluNotes, PluImage) and their cache.</summary>
Public Class cPluInfo
    Inherits cRecordset

    ''' <summary>
    ''' One cache shared by every cPluInfo instance, keyed by PLU number; it reads through a new
    ''' cPluInfo and fills one record a row.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cPluInfoRec)(Function() New cPluInfo, Function(objRec) objRec.m_lPluNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PluInfo")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Info", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PluNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' The key is ignored: the whole cache is dropped, not only the given PLU's record.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lPluNo As Long) As cPluInfoRec
        Return m_objCache.Find(lPluNo)
    End Function

End Class
