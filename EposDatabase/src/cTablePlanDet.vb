''' <summary>The tables of the table plan levels (TablePlanDet table: a table a row) and their cache by table number.</summary>
Public Class cTablePlanDet
    Inherits cRecordset

    ''' <summary>
    ''' A single cache shared by every instance and keyed by table number, with rows filled by
    ''' cTablePlanDetRec.InitFromDatabase. A lookup reads the table again after Clear, or after rows
    ''' of TablePlanDet have been written.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cTablePlanDetRec)(Function() New cTablePlanDet, Function(objRec) objRec.m_TableNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("TablePlanDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.OP_TABLE_PLAN, .Description = "Table Plan Tables", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Tablelevels, .Description = "Table Plan Tables", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTablePlanDetails, .Description = "Table Plan Tables", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Status_TableLayout, .Description = "Table Plan Tables", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        ' LevelNo is the offset column behind the HasOffsets flag set in all four registrations
        ' above.
        m_szOffsetField = "LevelNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' objKey is ignored: the whole cache is dropped, so the next lookup reads every table
        ' again.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lTableNo As Long) As cTablePlanDetRec
        Return m_objCache.Find(lTableNo)
    End Function

    ''' <summary>The table a reservation system knows by szTableRef, or Nothing.</summary>
    Public Function FindWithTableRef(ByVal szTableRef As String) As cTablePlanDetRec
        ' Tables are scanned in ascending table number, so when two tables share a reference the
        ' lower number is returned.
        For Each objRec As cTablePlanDetRec In m_objCache.Items.Values
            ' Tables with an empty reference are skipped, so an empty szTableRef never matches
            ' one. The comparison ignores case, so "t12" finds "T12".
            If objRec.ResTableRef.Length > 0 AndAlso String.Equals(objRec.ResTableRef, szTableRef, StringComparison.OrdinalIgnoreCase) Then Return objRec
        Next
        Return Nothing
    End Function

End Class
