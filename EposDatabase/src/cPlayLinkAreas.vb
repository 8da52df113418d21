''' <summary>The PlayLink play areas (PlayLinkAreas table) and their cache.</summary>
Public Class cPlayLinkAreas
    Inherits cRecordset

    ''' <summary>A play area: its times, capacity and the lines its tickets print.</summary>
    Public Class cPlayLinkAreasRec

        ' Bits of the Flags1 column.
        <Flags> Public Enum eFlags1
            ''' <summary>
            ''' This is the only bit tested, by AllowBookings. For example, Flags1 = 5 has bit value
            ''' 1 set, so that area takes advance bookings.
            ''' </summary>
            AllowAdvanceBooking = 1
        End Enum

        Public m_iOffset As Integer
        Public m_lFlags1 As Long
        ''' <summary>
        ''' Has eleven slots, 0 to 10, and only 1 to 10 are filled. A line number therefore indexes
        ''' it directly, and slot 0 stays Nothing.
        ''' </summary>
        Private m_arrReceiptText(10) As String

        Public Property Description As String = String.Empty
        Public Property BookingStartHour As Integer
        Public Property BookingStartMin As Integer
        Public Property BookingEndHour As Integer
        Public Property BookingEndMin As Integer
        Public Property MaxBookingsPerSlot As Integer
        Public Property MaxCapacity As Integer
        Public Property MinBookingQty As Integer
        Public Property PlayDuration As Integer

        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_iOffset = objRs.IntValue("Offset")
            m_lFlags1 = objRs.LongValue("Flags1")
            Description = objRs.StringValue("Description")
            BookingStartHour = objRs.IntValue("BookingStartHour")
            BookingStartMin = objRs.IntValue("BookingStartMin")
            BookingEndHour = objRs.IntValue("BookingEndHour")
            BookingEndMin = objRs.IntValue("BookingEndMin")
            MaxBookingsPerSlot = objRs.IntValue("MaxBookingsPerSlot")
            MaxCapacity = objRs.IntValue("MaxCapacity")
            MinBookingQty = objRs.IntValue("MinBookingQty")
            PlayDuration = objRs.IntValue("PlayDuration")
            For iLine As Integer = 1 To 10
                m_arrReceiptText(iLine) = objRs.StringValue("ReceiptText" & iLine.ToString("00"))
            Next
        End Sub

        ''' <summary>Whether the area takes bookings in advance.</summary>
        Public ReadOnly Property AllowBookings As Boolean
            Get
                ' Masks Flags1 with bit value 1, so the other bits set in the column don't change
                ' the answer.
                Return (m_lFlags1 And eFlags1.AllowAdvanceBooking) <> 0
            End Get
        End Property

        ''' <summary>Line iLine (1 to 10) of the text its tickets print.</summary>
        Public ReadOnly Property ReceiptText(ByVal iLine As Integer) As String
            Get
                ' Slot 0, or a line never read, comes back as an empty string. A number outside 0
                ' to 10 throws IndexOutOfRangeException.
                Return If(m_arrReceiptText(iLine), String.Empty)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The areas' cache is shared by every instance. It is keyed by m_iOffset and filled through
    ''' InitFromDataBase.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cPlayLinkAreasRec)(Function() New cPlayLinkAreas, Function(objRec) objRec.m_iOffset, Sub(objRec, objRs) objRec.InitFromDataBase(objRs))

    Public Sub New()
        MyBase.New("PlayLinkAreas")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPlayLinkAreas, .Description = "PlayLink Areas", .SetupForm = "frmPlayLinkAreas", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Empties the whole shared cache whatever objKey holds.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal iOffset As Integer) As cPlayLinkAreasRec
        Return m_objCache.Find(iOffset)
    End Function

    ''' <summary>How many areas have a value in szField ("*": how many areas there are).</summary>
    Public Function Count(ByVal szField As String) As Long
        Dim lCount As Long = 0
        ' COUNT of a column counts only rows where it is not null, while COUNT(*) counts every
        ' row. For example, 4 areas with one null Description give Count("Description") = 3 and
        ' Count("*") = 4. The result stays 0 when the open fails or no row comes back.
        If Open("SELECT COUNT(" & szField & ") AS AreaCount FROM " & TableName, True) AndAlso Not EOF Then lCount = LongValue("AreaCount")
        ' Closed whether or not Open succeeded, so the recordset is left shut after every call.
        Close()
        Return lCount
    End Function

    ''' <summary>Lists the areas (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPlayLinkAreasRec In m_objCache.Items.Values
            ' Each area shows its Description and carries m_iOffset as item data.
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_iOffset)
        Next
    End Sub

End Class
