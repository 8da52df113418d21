''' <summary>The locations of the site (number and description) that terminals belong to.</summary>
Public Class cLocations
    Inherits cRecordset

    ''' <summary>
    ''' Shared by every cLocations instance and keyed by m_lLocationNo; rows are read through a new
    ''' cLocations recordset and copied by cLocationsRec.InitFromDatabase.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cLocationsRec)(Function() New cLocations, Function(objRec) objRec.m_lLocationNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Locations")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Locations, .Description = "Locations", .SetupForm = "frmLocations", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "LocationNo"
    End Sub

    ''' <summary>
    ''' The key is ignored: removing any record empties the whole cache, so it is rebuilt from the
    ''' table on later use.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lLocationNo As Long) As cLocationsRec
        Return m_objCache.Find(lLocationNo)
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' Items appear in the order of the cache's Items collection, each carrying its location
        ' number as the value.
        For Each objRec As cLocationsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_szDescription, objRec.m_lLocationNo)
        Next
    End Sub

End Class
