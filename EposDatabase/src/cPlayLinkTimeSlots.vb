''' <summary>
''' The play area's bookable time slots: from the opening time to the closing time of the global
''' options, one every PlayLinkSlotDuration minutes (15 when unset), numbered from 1 (a slot's
''' band). Each slot takes its issue colour from the colour bands in use, in turn.
''' </summary>
Public Class cPlayLinkTimeSlots

    Private Const DEFAULT_MINUTES As Integer = 15

    Public Class cPlayLinkSlot

        Public m_dtEndTime As Date
        Public m_dtStartTime As Date
        Public m_iBandNo As Integer
        ''' <summary>The wristband colour issued for the slot; Color.Empty when none.</summary>
        Public m_objColour As Color = Color.Empty

        Public ReadOnly Property FormattedStartTime As String
            Get
                Return m_dtStartTime.ToString("HH:mm")
            End Get
        End Property

        Public ReadOnly Property VaildColour As Boolean
            Get
                Return m_objColour.ToArgb <> 0
            End Get
        End Property

    End Class

    ''' <summary>A slot's use: units booked and the bookings (each counted once).</summary>
    Public Class cPlayLinkSlotTotal

        Public m_iBandNo As Integer
        Public m_iUsed As Integer
        Private ReadOnly m_colBookings As New HashSet(Of Long)

        Public Sub Init(ByVal objSlot As cPlayLinkSlot)
            m_iBandNo = objSlot.m_iBandNo
            m_iUsed = 0
            m_colBookings.Clear()
        End Sub

        Public Sub AddBooking(ByVal lBookingRef As Long)
            m_colBookings.Add(lBookingRef)
        End Sub

        Public ReadOnly Property Bookings As Integer
            Get
                Return m_colBookings.Count
            End Get
        End Property

    End Class

    Private ReadOnly m_arrSlots As New List(Of cPlayLinkSlot)

    Public Sub New()
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim iMinutes As Integer = If(objOptions.PlayLinkSlotDuration > 0, objOptions.PlayLinkSlotDuration, DEFAULT_MINUTES)
        Dim dtOpen As Date = Date.Today.AddHours(objOptions.PlayLinkStartHour).AddMinutes(objOptions.PlayLinkStartMin)
        Dim dtClose As Date = Date.Today.AddHours(objOptions.PlayLinkEndHour).AddMinutes(objOptions.PlayLinkEndMin)
        If dtClose <= dtOpen Then dtClose = dtClose.AddDays(1)
        Dim arrColours As List(Of Color) = Enumerable.Range(1, 10).Where(Function(i) objOptions.PlayLinkBandInUse(i)).Select(Function(i) objOptions.PlayLinkBandColours(i)).ToList
        Dim dtStart As Date = dtOpen
        Do While dtStart < dtClose
            Dim objSlot As New cPlayLinkSlot With {.m_iBandNo = m_arrSlots.Count + 1, .m_dtStartTime = dtStart, .m_dtEndTime = dtStart.AddMinutes(iMinutes)}
            If arrColours.Count > 0 Then objSlot.m_objColour = arrColours(m_arrSlots.Count Mod arrColours.Count)
            m_arrSlots.Add(objSlot)
            dtStart = objSlot.m_dtEndTime
        Loop
    End Sub

    Public ReadOnly Property Slots As List(Of cPlayLinkSlot)
        Get
            Return m_arrSlots
        End Get
    End Property

    ''' <summary>The slot numbered iBandNo, or Nothing.</summary>
    Public Function GetBand(ByVal iBandNo As Integer) As cPlayLinkSlot
        Return m_arrSlots.FirstOrDefault(Function(o) o.m_iBandNo = iBandNo)
    End Function

    ''' <summary>The slot the time of day of dtTime falls in, or Nothing outside opening hours.</summary>
    Public Function GetSlot(ByVal dtTime As Date) As cPlayLinkSlot
        For Each objSlot As cPlayLinkSlot In m_arrSlots
            Dim tsStart As TimeSpan = objSlot.m_dtStartTime - Date.Today
            Dim tsEnd As TimeSpan = objSlot.m_dtEndTime - Date.Today
            For Each tsTime As TimeSpan In {dtTime.TimeOfDay, dtTime.TimeOfDay.Add(TimeSpan.FromDays(1))}
                If tsTime >= tsStart AndAlso tsTime < tsEnd Then Return objSlot
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>The slots a stay of iMinutes from the start of objSlot covers (objSlot first).</summary>
    Public Function GetSlots(ByVal objSlot As cPlayLinkSlot, ByVal iMinutes As Integer) As ArrayList
        Dim arrRet As New ArrayList
        If objSlot Is Nothing Then Return arrRet
        Dim dtEnd As Date = objSlot.m_dtStartTime.AddMinutes(Math.Max(1, iMinutes))
        For Each objNext As cPlayLinkSlot In m_arrSlots.Where(Function(o) o.m_iBandNo >= objSlot.m_iBandNo AndAlso o.m_dtStartTime < dtEnd)
            arrRet.Add(objNext)
        Next
        Return arrRet
    End Function

End Class
