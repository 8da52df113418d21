''' <summary>The pagers handed to customers (Pagers table) and their cache.</summary>
Public Class cPagers
    Inherits cRecordset

    ''' <summary>
    ''' Registers the table as the Pagers programming item. m_szOffsetField is set to PagerOffset,
    ''' the same column that the cache keys on and that Delete filters by.
    ''' </summary>
    Public Sub New()
        MyBase.New("Pagers")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPagers, .Description = "Pagers", .SetupForm = "frmPagers", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PagerOffset"
    End Sub

    ''' <summary>A pager: a row of Pagers.</summary>
    Public Class cPagersRec

        Public Property PagerOffset As Long
        Public Property Description As String = String.Empty
        Public Property PagerDeviceType As Long
        Public Property PagerID As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            PagerOffset = objRs.LongValue("PagerOffset")
            Description = objRs.StringValue("Description")
            PagerDeviceType = objRs.LongValue("PagerDeviceType")
            PagerID = objRs.LongValue("PagerID")
        End Sub

    End Class

    ''' <summary>
    ''' One cache is shared by every cPagers. It gets three things: a factory that makes the cPagers
    ''' it reads from, PagerOffset as each record's key, and InitFromDatabase to fill each record
    ''' from its row.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cPagersRec)(Function() New cPagers, Function(objRec) objRec.PagerOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    ''' <summary>
    ''' Empties the whole shared cache whatever objKey holds, not just the one pager.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lPagerOffset As Long) As cPagersRec
        Return m_objCache.Find(lPagerOffset)
    End Function

    ''' <summary>Lists the pagers (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' Each pager shows its Description and carries its PagerOffset as item data, taken from
        ' the shared cache rather than read from the table.
        For Each objRec As cPagersRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.PagerOffset)
        Next
    End Sub

    ''' <summary>Deletes the current row (a pager); False when there is none.</summary>
    Public Function Delete() As Boolean
        If EOF Then Return False
        ' The offset is taken from the current row before anything else. The DELETE statement
        ' needs it as @p0.
        Dim lOffset As Long = LongValue("PagerOffset")
        ' The shared cache is emptied before the row goes, so FindCache and InitCombo stop
        ' returning the cached pagers.
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE PagerOffset=@p0", False, lOffset)
    End Function

End Class
