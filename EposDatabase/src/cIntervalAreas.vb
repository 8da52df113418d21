''' <summary>The intervals (courses) a sale can be split into: a description, its journal text and where its items go.</summary>
Public Class cIntervalAreas
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cIntervalAreasRec)(Function() New cIntervalAreas, Function(objRec) objRec.m_lAreaNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("IntervalAreas")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramIntervalAreas, .Description = "Interval Areas", .SetupForm = "frmIntervalAreas", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "AreaNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lAreaNo As Long) As cIntervalAreasRec
        Return m_objCache.Find(lAreaNo)
    End Function

    ''' <summary>Lists the intervals (number, description); the number listed.</summary>
    Public Function InitListView(ByVal objList As Object) As Integer
        StartList(objList, True)
        For Each objRec As cIntervalAreasRec In m_objCache.Items.Values
            AddListItem(objList, objRec.m_lAreaNo, objRec.m_szDescription)
        Next
        Return m_objCache.Items.Count
    End Function

End Class
