''' <summary>The restrictions of the locations: one row a thing of a kind a location's terminals may not use.</summary>
Public Class cLocationsRestrict
    Inherits cRecordset

    ''' <summary>The kind of a restriction; 2 is seating areas (003 passes the number), and the other names of a kind share its value.</summary>
    Public Enum eRestrictType
        raNone
        raAdjustments
        raSeatingAreas
        raPromptGroup
        raClerk
        raTimedEvents
        SeatingAreaZones
        eSeatingArea = raSeatingAreas
        SeatingArea = raSeatingAreas
        eSignOn = raClerk
    End Enum

    Private Shared ReadOnly m_objCache As New cTableCache(Of cLocationsRestrictRec)(Function() New cLocationsRestrict, Function(objRec) RestrictKey(objRec.m_lLocationNo, objRec.m_eRestrictType, objRec.m_lOffset), Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Sub New()
        MyBase.New("LocationsRestrict")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Locations, .Description = "Location Restrictions", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "LocationNo"
    End Sub

    Private Shared Function RestrictKey(ByVal lLocationNo As Long, ByVal eType As eRestrictType, ByVal lOffset As Long) As String
        Return lLocationNo & ":" & CInt(eType) & ":" & lOffset
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Sub ClearCache()
        m_objCache.Clear()
    End Sub

    ''' <summary>The restriction of the location on that thing, Nothing when it is allowed.</summary>
    Public Function FindCache(ByVal lLocationNo As Long, ByVal eType As eRestrictType, ByVal lOffset As Long) As cLocationsRestrictRec
        Return m_objCache.Find(RestrictKey(lLocationNo, eType, lOffset))
    End Function

    ''' <summary>Opens the location's restrictions of the kind (every kind for raNone); True when one is found.</summary>
    Public Overloads Function Find(ByVal lLocationNo As Long, ByVal eType As eRestrictType) As Boolean
        Return Query("SELECT * FROM LocationsRestrict WHERE LocationNo = @p0 AND (@p1 = 0 OR RestrictType = @p1)", False, lLocationNo, eType) AndAlso Not EOF
    End Function

End Class
