''' <summary>
''' One open track (a table or tab) as the TrackingMaster table lists it, and what the till shows of it
''' from its sale: its order and customer, check-in details, reservation and totals.
''' </summary>
Public Class cTrackMasterRec

    ''' <summary>
    ''' Read by IsEngineerTrack and ValidOpenTrack, and filled from the Engineer column, the sale's
    ''' EngineerTrack or field 15 of a line of text.
    ''' </summary>
    Public m_bEngineer As Boolean
    Public m_bLocal As Boolean
    Public m_bSaleSuspend As Boolean
    ''' <summary>
    ''' Set True only by DecodeString, so it marks a record built from another till's line of text
    ''' rather than from a row or a sale.
    ''' </summary>
    Public m_bSentFromMaster As Boolean
    Public m_bTraining As Boolean
    Public m_dSubTotal As Double
    Public m_dtTimeBillPrinted As Date
    Public m_dtTimeLastStored As Date
    Public m_dtTimeOpened As Date
    Public m_iCourseStatus As Integer
    Public m_iEFTLockedByECR As Integer
    ''' <summary>
    ''' Filled only by DecodeString, from field 10. InitFromDatabase and InitFromTrans leave it as
    ''' it was.
    ''' </summary>
    Public m_iLastEcrStored As Integer
    Public m_iOnEcr As Integer
    Public m_lBillNo As Long
    Public m_lClerkLastUsed As Long
    Public m_lCovers As Long
    Public m_lFirstClerkSoldItem As Long
    Public m_lID As Long
    Public m_lLocation As Long
    Public m_lLockedToClerk As Long
    ''' <summary>
    ''' The track file's GUID. FileName and GUID expose it, GetTrackPath builds the file's path from
    ''' it, and ReplyString sends it as field 0.
    ''' </summary>
    Public m_szFileName As String
    Public m_szSeatsAssigned As String = String.Empty
    ''' <summary>
    ''' The name only. The TrackDescription getter puts the kind and number before it, and its
    ''' setter writes here.
    ''' </summary>
    Private m_szTrackName As String = String.Empty
    Public Property m_Offset As Long
    Public Property m_Type As cTransaction.eTrackType
    Public Property m_ObjTransaction As cTransaction
    Public Property OrderID As String = String.Empty
    Public Property PassCode As String = String.Empty
    Public Property PassPhrase As String = String.Empty
    Public Property Photo As String = String.Empty
    Public Property CheckInName As String = String.Empty
    Public Property WebOrderName As String = String.Empty
    ''' <summary>
    ''' Nothing until InitFromTrans builds it, so code reading it after InitFromDatabase or
    ''' DecodeString must allow for Nothing.
    ''' </summary>
    Public Property USERIDS As ArrayList
    Public Property ResBookingRef As String = String.Empty
    Public Property ResCheckID As String = String.Empty
    Public Property ResStatus As cTransaction.eNumResStatus
    Public Property ResType As cTransaction.eNumResType
    Public Property TrackSpendLimit As Decimal
    Public Property TotalToPayWithoutPrePay As Decimal
    Public Property PLUCount As Long

    Public Property FileName As String
        Get
            Return m_szFileName
        End Get
        Set(ByVal value As String)
            m_szFileName = value
        End Set
    End Property

    Public ReadOnly Property GUID As String
        Get
            Return m_szFileName
        End Get
    End Property

    Public ReadOnly Property LongGUID As Long
        Get
            Dim objGuid As Guid
            ' Parses the file name as a Guid and takes the absolute value of its first eight bytes
            ' read as an Int64. Gives 0 when the name is not a Guid, for example an empty name.
            Return If(System.Guid.TryParse(m_szFileName, objGuid), Math.Abs(BitConverter.ToInt64(objGuid.ToByteArray, 0)), 0)
        End Get
    End Property

    Public ReadOnly Property IsEngineerTrack As Boolean
        Get
            Return m_bEngineer
        End Get
    End Property

    Public ReadOnly Property TypeString As String
        Get
            Return cTransaction.TrackTypeDescription(m_Type)
        End Get
    End Property

    Public ReadOnly Property TrackTypeString As String
        Get
            Return m_Type.ToString
        End Get
    End Property

    ' The track as the till shows it: its kind and number, and its name when it has one (what is set is the name).
    Public Property TrackDescription As String
        Get
            Dim szDesc As String = cTransaction.TrackTypeDescription(m_Type, m_Offset)
            ' With no name the description stands alone. With a name it is joined by a space and
            ' trimmed, so a blank description leaves no leading space.
            Return If(m_szTrackName.Length > 0, (szDesc & " " & m_szTrackName).Trim, szDesc)
        End Get
        Set(ByVal value As String)
            ' Nothing becomes empty so the Length test in the getter cannot fail.
            m_szTrackName = If(value, String.Empty)
        End Set
    End Property

    Public ReadOnly Property HasPasscodeorPassphrase As Boolean
        Get
            Return PassCode.Length > 0 OrElse PassPhrase.Length > 0
        End Get
    End Property

    ' The code a customer keyed opens the track: its pass code, or its pass phrase (case ignored).
    Public Function HasPinCode(ByVal szCode As String) As Boolean
        ' An empty or missing entry never matches, so a track without a pass code or phrase cannot
        ' be opened by keying nothing.
        If String.IsNullOrEmpty(szCode) Then Return False
        ' The pass code must match as it stands; only the pass phrase is compared ordinally with
        ' case ignored.
        Return szCode = PassCode OrElse String.Equals(szCode, PassPhrase, StringComparison.OrdinalIgnoreCase)
    End Function

    ' A real, live track a customer can pay: not training, not an engineer's, and its track file named
    ' (a track read from a TrackingMaster row or another till's line of text carries no sale).
    Public ReadOnly Property ValidOpenTrack As Boolean
        Get
            Return Not m_bTraining AndAlso Not m_bEngineer AndAlso Not String.IsNullOrEmpty(m_szFileName)
        End Get
    End Property

    Public Function GetTrackPath(ByVal szAppPath As String) As String
        Return cTransaction.TrackPath(szAppPath, m_szFileName)
    End Function

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        ' Column names differ from member names here: TrackFileName, ItemCount, TimeCreated and
        ' TrackDesc. OnEcr is not read, so m_iOnEcr keeps its earlier value.
        m_lID = objRs.LongValue("ID")
        m_szFileName = objRs.StringValue("TrackFileName")
        m_Type = CType(objRs.IntValue("TrackType"), cTransaction.eTrackType)
        m_Offset = objRs.LongValue("Offset")
        m_lBillNo = objRs.LongValue("BillNo")
        m_lCovers = objRs.LongValue("Covers")
        m_dSubTotal = objRs.DoubleValue("SubTotal")
        PLUCount = objRs.LongValue("ItemCount")
        m_lLocation = objRs.LongValue("Location")
        m_lLockedToClerk = objRs.LongValue("LockedToClerk")
        m_lClerkLastUsed = objRs.LongValue("ClerkLastUsed")
        m_lFirstClerkSoldItem = objRs.LongValue("FirstClerkSoldItem")
        m_iOnEcr = objRs.IntValue("OnEcr")
        m_iLastEcrStored = objRs.IntValue("LastEcrStored")
        m_iEFTLockedByECR = objRs.IntValue("EFTLockedByECR")
        m_iCourseStatus = objRs.IntValue("CourseStatus")
        m_bTraining = objRs.BoolValue("Training")
        m_bEngineer = objRs.BoolValue("Engineer")
        m_bSaleSuspend = objRs.BoolValue("SaleSuspend")
        m_bLocal = objRs.BoolValue("LocalTrack")
        m_dtTimeOpened = objRs.DateValue("TimeCreated")
        m_dtTimeLastStored = objRs.DateValue("TimeLastStored")
        m_dtTimeBillPrinted = objRs.DateValue("TimeBillPrinted")
        m_szSeatsAssigned = objRs.StringValue("SeatsAssigned")
        m_szTrackName = objRs.StringValue("TrackDesc")
    End Sub

    ' The track as its sale stands (the bill at iTransPos, 0 the current one).
    Public Sub InitFromTrans(ByVal objTrans As cTransaction, Optional ByVal iTransPos As Integer = 0)
        ' The sale is kept so SendTrackCompleteMessage can send it as this till holds it, instead
        ' of reading the track file back.
        m_ObjTransaction = objTrans
        m_szFileName = objTrans.TransactionGUID
        m_Type = objTrans.TrackType
        m_Offset = objTrans.Offset
        m_szTrackName = objTrans.TrackName
        m_lBillNo = objTrans.BillNo
        m_lCovers = objTrans.Covers(False)
        m_lLocation = objTrans.Location
        m_lLockedToClerk = objTrans.LockedToClerk
        m_lClerkLastUsed = objTrans.LastStoredClerk
        m_lFirstClerkSoldItem = objTrans.FirstClerkSoldItem
        m_iLastEcrStored = objTrans.LastEcrStored
        m_iEFTLockedByECR = objTrans.EFTLockECR
        m_bTraining = objTrans.TrainingTrack
        m_bEngineer = objTrans.EngineerTrack
        m_bSaleSuspend = objTrans.SuspendedSale
        m_dtTimeOpened = objTrans.TimeCreated
        m_dtTimeLastStored = objTrans.LastStoredTime
        m_dtTimeBillPrinted = objTrans.BillPrintTime
        ' A positive iTransPos takes that bill's total to pay from GetTotalsByTransPOS. Otherwise
        ' the whole sale's TotalToPay(True) is stored as a Double.
        m_dSubTotal = If(iTransPos > 0, objTrans.GetTotalsByTransPOS(iTransPos).m_dTotalToPay, CDbl(objTrans.TotalToPay(True)))
        TotalToPayWithoutPrePay = objTrans.TotalToPayWithoutPrePay
        PLUCount = objTrans.PluCount(False, False)
        ResBookingRef = objTrans.ResBookingRef
        ResCheckID = objTrans.ResCheckID
        ResStatus = objTrans.ResStatus
        ResType = objTrans.ResType
        WebOrderName = objTrans.WebOrderName
        Dim objLimit As cTransItem = objTrans.MaxTrackSpendLine
        ' The spend limit is the total value of the sale's MaxTrackSpendLine, or 0 when the sale
        ' has none.
        TrackSpendLimit = If(objLimit Is Nothing, 0, CDec(objLimit.TotalValue))
        ' Rebuilt on each call from the uncorrected customer lines of every bill. It keeps each
        ' non-empty user ID once, in the order first seen.
        USERIDS = New ArrayList
        For Each objCustomer As cTransItem In objTrans.GetLineItemsNotCorrectedWithALLTransPOS(cTransItem.eLineTypes.ePepperCustomer)
            If objCustomer.UserID.Length > 0 AndAlso Not USERIDS.Contains(objCustomer.UserID) Then USERIDS.Add(objCustomer.UserID)
            ' Order, pass and check-in details come from customer lines only while OrderID is
            ' still empty. The first line with an order ID fixes them, and a later call on the
            ' same record keeps them.
            If OrderID.Length = 0 Then
                OrderID = objCustomer.OrderID
                PassCode = objCustomer.PassCode
                PassPhrase = objCustomer.PassPhrase
                Photo = objCustomer.StringData2
                CheckInName = objCustomer.CheckedInName
            End If
        Next
    End Sub

    ' The track file and its TrackingMaster row go.
    Public Sub DeleteTrack(ByVal szAppPath As String, ByVal objThisEcr As cECRRec)
        Dim objTracking As New cTrackingMaster
        ' DeleteTrackFile deletes the file only when szAppPath is not empty. It then deletes every
        ' row with this file name, backup rows included.
        objTracking.DeleteTrackFile(szAppPath, m_szFileName)
    End Sub

    ' The track as one line of text, as cTrackingMaster.ReplyString writes it.
    Public Function ReplyString(ByVal iEcrNo As Integer) As String
        ' Joined with ChrW(31) into 22 fields read back by position in DecodeString. iEcrNo takes
        ' field 10, so the receiver's m_iOnEcr is the till named here. Times travel as ticks so
        ' they come back exact.
        Return String.Join(ChrW(31), m_szFileName, CInt(m_Type), m_Offset, m_lBillNo, m_lCovers, m_dSubTotal, m_lLocation, m_lLockedToClerk, m_lClerkLastUsed,
                           m_lFirstClerkSoldItem, iEcrNo, m_iLastEcrStored, m_iEFTLockedByECR, m_iCourseStatus, m_bTraining, m_bEngineer, m_bSaleSuspend,
                           m_bLocal, m_dtTimeOpened.Ticks, m_dtTimeLastStored.Ticks, m_dtTimeBillPrinted.Ticks, m_szSeatsAssigned)
    End Function

    Public Sub DecodeString(ByVal szText As String)
        Dim arr() As String = szText.Split(ChrW(31))
        ' A line of fewer than 22 fields leaves the record unchanged and m_bSentFromMaster not
        ' set.
        If arr.Length < 22 Then Exit Sub
        m_szFileName = arr(0)
        m_Type = CType(CInt(arr(1)), cTransaction.eTrackType)
        m_Offset = CLng(arr(2))
        m_lBillNo = CLng(arr(3))
        m_lCovers = CLng(arr(4))
        ' Val reads the leading number of the subtotal text and gives 0 when there is none.
        m_dSubTotal = Val(arr(5))
        m_lLocation = CLng(arr(6))
        m_lLockedToClerk = CLng(arr(7))
        m_lClerkLastUsed = CLng(arr(8))
        m_lFirstClerkSoldItem = CLng(arr(9))
        m_iOnEcr = CInt(arr(10))
        m_iLastEcrStored = CInt(arr(11))
        m_iEFTLockedByECR = CInt(arr(12))
        m_iCourseStatus = CInt(arr(13))
        ' CBool reads back the True and False text that String.Join wrote for the Boolean fields.
        m_bTraining = CBool(arr(14))
        m_bEngineer = CBool(arr(15))
        m_bSaleSuspend = CBool(arr(16))
        m_bLocal = CBool(arr(17))
        ' New Date(ticks) restores each time exactly as ReplyString sent it, a zero tick count
        ' giving Date.MinValue.
        m_dtTimeOpened = New Date(CLng(arr(18)))
        m_dtTimeLastStored = New Date(CLng(arr(19)))
        m_dtTimeBillPrinted = New Date(CLng(arr(20)))
        m_szSeatsAssigned = arr(21)
        ' Set last, so only a fully decoded line marks the record as sent from the master.
        m_bSentFromMaster = True
    End Sub

    ' The track as a line of the open tracks file sent to StockNet: the till, business day and the
    ' track's number, kind, bill, covers, total and times.
    Public Function StockNetReplyString(ByVal iEcrNo As Integer, ByVal dtBusinessDate As Date, ByVal bSendFiles As Boolean) As String
        ' Twelve comma-separated fields begin with "TRK", the till, and the business date as
        ' yyyyMMdd. The subtotal is written invariantly to two places, so 12.5 becomes "12.50".
        ' The times are written as yyyyMMddHHmmss, and the last field is 1 when files are sent,
        ' else 0.
        Return String.Join(",", "TRK", iEcrNo, dtBusinessDate.ToString("yyyyMMdd"), m_szFileName, CInt(m_Type), m_Offset, m_lBillNo, m_lCovers,
                           m_dSubTotal.ToString("0.00", Globalization.CultureInfo.InvariantCulture), m_dtTimeOpened.ToString("yyyyMMddHHmmss"),
                           m_dtTimeLastStored.ToString("yyyyMMddHHmmss"), If(bSendFiles, 1, 0))
    End Function

End Class
