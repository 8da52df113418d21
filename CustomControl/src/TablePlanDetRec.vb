''' <summary>
''' A table (or one of its seats) on the table plan: where it stands, its shape and seats, and
''' the bills open on it (StatusInfo) from which its status comes.
''' </summary>
Public Class TablePlanDetRec
    ''' <summary>The shapes; Circle and Circular are other names of CircleTable, Rectangular of Rectangle.</summary>
    Public Enum TableType
        Square = 0
        CircleTable = 1
        DiamondTable = 2
        Rectangle = 3
        Circle = CircleTable
        Circular = CircleTable
        Rectangular = Rectangle
    End Enum

    Public Enum TableStatus
        NotOpen
        InUse
        Stored
        Billed
        BillPrinted
        eReserved
    End Enum

    Public Property Caption As String = String.Empty
    Public Property CustomerName As String = String.Empty
    Public Property DeliveryCode As String = String.Empty
    Public Property DeliveryLocation As String = String.Empty
    Public Property InTransferMode As Boolean
    Public m_bAutoSizeTable As Boolean
    Public m_bIsSeat As Boolean
    Public m_bStatusUpdated As Boolean
    Public m_iSeatNo As Integer
    Public m_iSeatsAccross As Integer
    Public m_iSeatsDown As Integer
    Public m_lCovers As Long
    Public m_lHeight As Long
    Public m_lJoinedToTableNo As Long
    Public m_lLevelNo As Long
    Public m_lTableNo As Long
    Public m_lWidth As Long
    ''' <summary>The table's status; a change sets m_bStatusUpdated, so the plan draws the table again at its next status check.</summary>
    Public Property m_TableStatus As TableStatus
        Get
            Return m_eTableStatus
        End Get
        Set(ByVal eStatus As TableStatus)
            If eStatus <> m_eTableStatus Then m_bStatusUpdated = True
            m_eTableStatus = eStatus
        End Set
    End Property
    Private m_eTableStatus As TableStatus
    Public m_TblType As TableType
    Public m_X1 As Object
    Public m_X2 As Object
    Public m_Y1 As Object
    Public m_Y2 As Object
    Public Property ResTableRef As Object
    ''' <summary>The bills open on the table (cTablePlanStatusInfo).</summary>
    Public Property StatusInfo As New ArrayList
    Public m_bHiLight As Boolean
    Public m_bTableDisabled As Boolean
    ''' <summary>Where the plan last drew the table.</summary>
    Friend m_objRect As Rectangle

    ''' <summary>Selected on the plan (one of several when joining).</summary>
    Public Property Hilight As Boolean
        Get
            Return m_bHiLight
        End Get
        Set(ByVal bValue As Boolean)
            m_bHiLight = bValue
        End Set
    End Property

    ''' <summary>The table the bills of a joined table are kept under: the one it is joined to, else itself.</summary>
    Public ReadOnly Property JoinedTableNo As Long
        Get
            Return If(m_lJoinedToTableNo > 0, m_lJoinedToTableNo, m_lTableNo)
        End Get
    End Property

    ''' <summary>True when the table has a bill on it.</summary>
    Public ReadOnly Property IsSeated As Boolean
        Get
            Return StatusInfo.Count > 0
        End Get
    End Property

    ''' <summary>True when one of the table's bills is open on a till now.</summary>
    Public ReadOnly Property IsOpen As Boolean
        Get
            For Each objInfo As cTablePlanStatusInfo In StatusInfo
                If objInfo.m_eBillStatus = TableStatus.InUse Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>Where the table is on the plan as last drawn (its stored place and size before that).</summary>
    Public Function getRect() As Rectangle
        If Not m_objRect.IsEmpty Then Return m_objRect
        Return New Rectangle(CInt(Val(m_X1)), CInt(Val(m_Y1)), CInt(m_lWidth), CInt(m_lHeight))
    End Function

    ''' <summary>
    ''' Adds a bill reported by the tracking master; the table's status becomes the bill's: in use
    ''' while open on a till, bill printed once printed, otherwise stored.
    ''' </summary>
    Public Sub AddInfo(ByVal bLocal As Boolean, ByVal szFileName As String, ByVal dSubTotal As Double, ByVal dtTimeBillPrinted As Date,
                       ByVal dtTimeLastStored As Date, ByVal dtTimeOpened As Date, ByVal iOnEcr As Integer, ByVal lBillNo As Long, ByVal lCovers As Long,
                       ByVal lOffset As Long, ByVal lClerkLastUsed As Long, ByVal iPluCount As Integer, ByVal szSeatsAssigned As String,
                       ByVal szTrackDesc As String, ByVal bEngineer As Boolean, ByVal bTraining As Boolean, ByVal iCourseStatus As Integer,
                       ByVal lCourseColour As Long, ByVal szBillStatusDesc As String, ByVal szClerkName As String, ByVal szCourseName As String,
                       ByVal szCurrencySymbol As String, ByVal szResBookingRef As String, ByVal szResCheckID As String)
        Dim objInfo As New cTablePlanStatusInfo With {
            .m_bIsLocal = bLocal, .FileName = If(szFileName, String.Empty), .m_dSubTotal = dSubTotal, .m_dtTimeBillPrinted = dtTimeBillPrinted,
            .m_dtTimeLastStored = dtTimeLastStored, .m_dtTimeOpened = dtTimeOpened, .m_iOnEcr = iOnEcr, .m_lBillNo = lBillNo, .m_lCovers = lCovers,
            .m_lClerkLastUsed = lClerkLastUsed, .m_iPluCount = iPluCount, .m_szSeatsAssigned = If(szSeatsAssigned, String.Empty),
            .m_szTrackDesc = If(szTrackDesc, String.Empty), .m_bEngineer = bEngineer, .m_bTraining = bTraining, .m_iCourseStatus = iCourseStatus,
            .m_lCourseColour = lCourseColour, .m_szClerkName = If(szClerkName, String.Empty), .m_szCourseName = If(szCourseName, String.Empty),
            .m_szCurrencySymbol = If(szCurrencySymbol, String.Empty), .ResBookingRef = If(szResBookingRef, String.Empty), .ResCheckID = If(szResCheckID, String.Empty)}
        If iOnEcr > 0 Then
            objInfo.m_eBillStatus = TableStatus.InUse
        ElseIf dtTimeBillPrinted > Date.MinValue Then
            objInfo.m_eBillStatus = TableStatus.BillPrinted
        Else
            objInfo.m_eBillStatus = TableStatus.Stored
        End If
        objInfo.BillStatusDesc = If(String.IsNullOrEmpty(szBillStatusDesc),
                                    (objInfo.m_szTrackDesc & " " & objInfo.m_szCurrencySymbol & dSubTotal.ToString("0.00") & " " & objInfo.m_szClerkName).Trim(),
                                    szBillStatusDesc)
        StatusInfo.Add(objInfo)
        ' The table shows its most pressing bill: one open on a till, then a printed one, then a stored one.
        If m_TableStatus = TableStatus.NotOpen OrElse m_TableStatus = TableStatus.eReserved OrElse
           (m_TableStatus <> TableStatus.InUse AndAlso objInfo.m_eBillStatus = TableStatus.InUse) OrElse
           (m_TableStatus = TableStatus.Stored AndAlso objInfo.m_eBillStatus = TableStatus.BillPrinted) Then
            m_TableStatus = objInfo.m_eBillStatus
        End If
        m_lCovers += lCovers
        m_bStatusUpdated = True
    End Sub

    ''' <summary>The bill kept in that file, or Nothing.</summary>
    Public Function GetInfo(ByVal szFileName As String) As cTablePlanStatusInfo
        For Each objInfo As cTablePlanStatusInfo In StatusInfo
            If String.Equals(objInfo.FileName, szFileName, StringComparison.OrdinalIgnoreCase) Then Return objInfo
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Marks bills left alone too long: a printed bill after iBillTimeout minutes from printing,
    ''' any other stored bill after iMainTimeout minutes from its last store (0: never). A change
    ''' sets m_bStatusUpdated so the plan redraws the table.
    ''' </summary>
    Public Sub CheckTimes(ByVal iBillTimeout As Integer, ByVal iMainTimeout As Integer)
        For Each objInfo As cTablePlanStatusInfo In StatusInfo
            Dim bInactive As Boolean = False
            Select Case objInfo.m_eBillStatus
                Case TableStatus.BillPrinted
                    bInactive = iBillTimeout > 0 AndAlso Date.Now.Subtract(objInfo.m_dtTimeBillPrinted).TotalMinutes > iBillTimeout
                Case TableStatus.Stored
                    bInactive = iMainTimeout > 0 AndAlso objInfo.m_dtTimeLastStored > Date.MinValue AndAlso Date.Now.Subtract(objInfo.m_dtTimeLastStored).TotalMinutes > iMainTimeout
            End Select
            If objInfo.m_bInactive <> bInactive Then
                objInfo.m_bInactive = bInactive
                m_bStatusUpdated = True
            End If
        Next
    End Sub

    ''' <summary>A copy of the table as it is now, with its own list of bills.</summary>
    Friend Function CopyRec() As TablePlanDetRec
        Dim objCopy As TablePlanDetRec = CType(Me.MemberwiseClone(), TablePlanDetRec)
        objCopy.StatusInfo = New ArrayList(StatusInfo)
        Return objCopy
    End Function

    ''' <summary>The table has no bills, reservation or covers again.</summary>
    Public Sub ClearStatus()
        If StatusInfo.Count > 0 OrElse m_TableStatus <> TableStatus.NotOpen Then m_bStatusUpdated = True
        StatusInfo.Clear()
        m_TableStatus = TableStatus.NotOpen
        CustomerName = String.Empty
        m_lCovers = 0
    End Sub
End Class
