''' <summary>The tax groups (TaxGroupsHeader table: a number and description a group; its rates are cTaxGroupsDetail's).</summary>
Public Class cTaxGroupsHeader
    Inherits cRecordset

    ''' <summary>
    ''' One tax group as the cache holds it: its number and description.
    ''' </summary>
    Public Class cTaxGroupsHeaderRec

        Public m_TaxGroupNo As Long
        Public Property Description As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_TaxGroupNo = objRs.LongValue("TaxGroupNo")
            Description = objRs.StringValue("Description")
        End Sub

    End Class

    ''' <summary>
    ''' A cache keyed by TaxGroupNo and shared by every instance. FindCache, CacheCount and
    ''' InitCombo all read it, and cTaxGroupLinks uses it through FindCache.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cTaxGroupsHeaderRec)(Function() New cTaxGroupsHeader, Function(objRec) objRec.m_TaxGroupNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("TaxGroupsHeader")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTaxGroups, .Description = "Tax Groups", .SetupForm = "frmTaxGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "TaxGroupNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' objKey is ignored: the whole cache is dropped.
        m_objCache.Clear()
    End Sub

    ''' <summary>How many tax groups there are.</summary>
    Public Shared Function CacheCount() As Integer
        ' Reading Items reloads the table when it was cleared or written, so the count reflects
        ' the current rows: 0 for an empty table.
        Return m_objCache.Items.Count
    End Function

    Public Function FindCache(ByVal lTaxGroupNo As Long) As cTaxGroupsHeaderRec
        ' Returns Nothing when no group has that number, and cTaxGroupLinks then shows "Tax Group
        ' n".
        Return m_objCache.Find(lTaxGroupNo)
    End Function

    ''' <summary>Lists the tax groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' Groups are added in ascending group number, the cache's key order.
        For Each objRec As cTaxGroupsHeaderRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_TaxGroupNo)
        Next
    End Sub

End Class
