''' <summary>The table plan levels (TablePlanHead table: a floor plan a row) and their cache.</summary>
Public Class cTablePlanHead
    Inherits cRecordset

    ''' <summary>
    ''' A cache keyed by level number and shared by every instance. The reader casts the recordset
    ''' to cTablePlanHead so that InitHeadRec can read its current row. The cast holds because
    ''' fnTable always creates a cTablePlanHead.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of CustomControl.cTablePlanHeadRec)(Function() New cTablePlanHead, Function(objRec) objRec.m_Level, Sub(objRec, objRs) CType(objRs, cTablePlanHead).InitHeadRec(objRec))

    Public Sub New()
        MyBase.New("TablePlanHead")
        ' Only this registration names a setup form and allows deleting and adding. The other
        ' three allow sending only.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.OP_TABLE_PLAN, .Description = "Table Plan", .SetupForm = "frmTablePlanSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Tablelevels, .Description = "Table Plan", .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTablePlanDetails, .Description = "Table Plan", .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Status_TableLayout, .Description = "Table Plan", .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "LevelNo"
    End Sub

    Public Overrides Sub Cache()
        ' Reads the whole table now, replacing whatever the cache held.
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' objKey is ignored: any change drops every cached level, and the next lookup reloads all
        ' of them.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lLevelNo As Long) As CustomControl.cTablePlanHeadRec
        Return m_objCache.Find(lLevelNo)
    End Function

    ''' <summary>Fills a level's record from the current row.</summary>
    Public Sub InitHeadRec(ByVal objRec As CustomControl.cTablePlanHeadRec)
        ' Reads the row the recordset is positioned on, so the caller must position it first.
        objRec.m_Level = LongValue("LevelNo")
        objRec.Description = StringValue("Description")
        objRec.m_ScreenHeight = IntValue("ScreenHeight")
        objRec.m_ScreenWidth = IntValue("ScreenWidth")
        objRec.BackImage = StringValue("ImageFileName")
        objRec.m_bIgnoreTableReservations = BoolValue("IgnoreTableReservations")
    End Sub

    ''' <summary>The lowest value of szField in the rows that match szWhere (all when empty), 0 when there is none.</summary>
    Public Function MinNo(ByVal szField As String, ByVal szWhere As String) As Long
        Dim szSql As String = "SELECT MIN(" & szField & ") AS MinNo FROM " & TableName
        ' With no filter the minimum is taken over the whole table.
        If Not String.IsNullOrEmpty(szWhere) Then szSql &= " WHERE " & szWhere
        Dim lMin As Long = 0
        ' When Open fails or returns no row, lMin stays 0. For example, levels 3, 5 and 9 with an
        ' empty szWhere give 3.
        If Open(szSql, True) AndAlso Not EOF Then lMin = LongValue("MinNo")
        Close()
        Return lMin
    End Function

    ''' <summary>Lists the levels (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' SortedList values come out in key order, so the levels are listed in ascending level
        ' number.
        For Each objRec As CustomControl.cTablePlanHeadRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_Level)
        Next
    End Sub

    ''' <summary>Lists the levels: number and description, ItemData the number.</summary>
    Public Sub InitRoundedListView(ByVal objList As CustomControl.RoundedListview)
        StartList(objList)
        ' In ascending level number, like InitCombo, because the cache keys are Long level
        ' numbers.
        For Each objRec As CustomControl.cTablePlanHeadRec In m_objCache.Items.Values
            AddListItem(objList, objRec.m_Level, CStr(objRec.Description))
        Next
    End Sub

End Class
