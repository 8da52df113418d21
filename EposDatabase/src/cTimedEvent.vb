''' <summary>The timed events (TimedEvents table) and their cache: what is switched on at times of day (price levels, disabled PLUs, age checks ...).</summary>
Public Class cTimedEvent
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cTimedEventRec)(Function() New cTimedEvent, Function(objRec) objRec.m_lEventNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("TimedEvents")
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lEventNo As Long) As cTimedEventRec
        Return m_objCache.Find(lEventNo)
    End Function

    ''' <summary>
    ''' The events of a type active now at a location: in their times, not prohibited at the location, and, when a
    ''' business date is given, not switched off for it.
    ''' </summary>
    Public Function InEvents(ByVal eType As cTimedEventRec.eEventTypes, ByVal lLocation As Long, Optional ByVal dtBusinessDate As Date = Nothing) As cTimedEventRec()
        Dim arrEvents As New List(Of cTimedEventRec)
        Dim objRestrict As New cLocationsRestrict
        Dim dtNow As Date = Date.Now
        For Each objRec As cTimedEventRec In m_objCache.Items.Values
            If objRec.m_eEventType <> eType OrElse Not objRec.InTime(dtNow) Then Continue For
            If dtBusinessDate <> Nothing AndAlso objRec.DisableOnBusDay.Date = dtBusinessDate.Date Then Continue For
            If objRestrict.FindCache(lLocation, cLocationsRestrict.eRestrictType.raTimedEvents, objRec.m_lEventNo) IsNot Nothing Then Continue For
            arrEvents.Add(objRec)
        Next
        Return arrEvents.ToArray()
    End Function

    ''' <summary>The first event of a type active now at a location on a business date, or Nothing.</summary>
    Public Function InEvent(ByVal eType As cTimedEventRec.eEventTypes, ByVal lLocation As Long, ByVal dtBusinessDate As Date) As cTimedEventRec
        Dim arrEvents() As cTimedEventRec = InEvents(eType, lLocation, dtBusinessDate)
        If arrEvents.Length = 0 Then Return Nothing
        Return arrEvents(0)
    End Function

    ''' <summary>Writes an event's business date switch.</summary>
    Public Function Save(ByVal objRec As cTimedEventRec) As Boolean
        If Not (Query("SELECT * FROM " & TableName & " WHERE EventNo=@p0", False, objRec.m_lEventNo) AndAlso Not EOF) Then
            Close()
            Return False
        End If
        SetFields("DisableOnBusDay", objRec.DisableOnBusDay)
        Dim bOK As Boolean = Update()
        Close()
        m_objCache.Clear()
        Return bOK
    End Function

End Class
