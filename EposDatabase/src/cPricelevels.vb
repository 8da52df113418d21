''' <summary>The price levels (PriceLevels table) and their cache.</summary>
Public Class cPricelevels
    Inherits cRecordset

    ''' <summary>
    ''' The shared cache builds its records by reading through a new cPricelevels, keys each by
    ''' m_PriceLevelNo and fills it with InitFromDatabase, so every instance sees the same records.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cPriceLevelsRec)(Function() New cPricelevels, Function(objRec) objRec.m_PriceLevelNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PriceLevels")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Pricelevels, .Description = "Price Levels", .SetupForm = "frmPriceLevels", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PriceLevelNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' objKey is not read; any removal empties the whole cache instead of one record.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lPriceLevelNo As Long) As cPriceLevelsRec
        Return m_objCache.Find(lPriceLevelNo)
    End Function

    ''' <summary>Writes a price level, adding it when it is new.</summary>
    Public Function Save(ByVal objRec As cPriceLevelsRec) As Boolean
        ' An existing row is edited and a missing one is added, and a failed query also takes the
        ' AddNew path; PriceLevelNo is set only on a new row, so an edit keeps the row's key.
        If Query("SELECT * FROM " & TableName & " WHERE PriceLevelNo=@p0", False, objRec.m_PriceLevelNo) AndAlso Not EOF Then
            Edit()
        Else
            AddNew()
            SetFields("PriceLevelNo", objRec.m_PriceLevelNo)
        End If
        SetFields("Description", objRec.Description)
        Dim bOK As Boolean = Update()
        Close()
        ' The cache is emptied after every save, whatever Update returned, so it no longer holds
        ' the old description.
        m_objCache.Clear()
        Return bOK
    End Function

    ''' <summary>Lists the price levels (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' The entries come from the shared cache, not from the table.
        For Each objRec As cPriceLevelsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_PriceLevelNo)
        Next
    End Sub

End Class
