''' <summary>The reason codes (ReasonCodes table): numbered texts of each kind (refund, no sale, job code, room charge code ...), and their cache.</summary>
Public Class cReasonCodes
    Inherits cRecordset

    ''' <summary>
    ''' One cache is shared by every instance and keyed by CacheKey, so the same number can exist
    ''' under different kinds. Rows are read through a new cReasonCodes and
    ''' cReasonCodesRec.InitFromDatabase, and UpdateReason, DeleteReason and RemoveCacheRec all
    ''' empty it.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cReasonCodesRec)(Function() New cReasonCodes, Function(objRec) CacheKey(objRec.m_eType, objRec.m_lCodeNo), Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Sub New()
        MyBase.New("ReasonCodes")
        ' Each AddProgInfo below gives one reason kind its own programming screen over this one
        ' table, told apart only by the ReasonType filter; Adjustment Reasons, for example, sees
        ' the rows where ReasonType=6. Kinds with no entry here, such as Wastage (16) or Logoff
        ' (22), have no screen of their own.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAdjustmentReasons, .Description = "Adjustment Reasons", .SetupForm = "frmAdjustmentReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.ADJUSTMENT_REASON_CODE)})
        ' Comp Reasons filters on eDiscountReasonsAdjustment, which is 3 (complimentary), not the
        ' adjustment kind 6 used above.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramCompReasons, .Description = "Comp Reasons", .SetupForm = "frmCompReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eDiscountReasonsAdjustment)})
        ' Error Correct Reasons is kind 10, which also carries the name VoidReasonCode; the Void
        ' Reasons screen further down is kind 11.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramErrorCorrectReasons, .Description = "Error Correct Reasons", .SetupForm = "frmErrorCorrectReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.ReasonErrorCorrect)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramKPMessages, .Description = "KP Messages", .SetupForm = "frmKPMessages", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.KP_MESSAGES)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramKVTicketTypes, .Description = "KV Ticket Types", .SetupForm = "frmKVTicketTypes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eKVTicketType)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramNoSaleReasons, .Description = "No Sale Reasons", .SetupForm = "frmNoSaleReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.NoSaleReasonCodes)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPaidInReasons, .Description = "Paid In Reasons", .SetupForm = "frmPaidInReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.PaidInReason)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPaidOutReasons, .Description = "Paid Out Reasons", .SetupForm = "frmPaidOutReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.egrcPaidOutReasons)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRefundReasons, .Description = "Refund Reasons", .SetupForm = "frmRefundReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.RefundReasons)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRefusalReasons, .Description = "Credit Refusal Reasons", .SetupForm = "frmRefusalReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eCreditRefusalReasons)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomChargeCodes, .Description = "Room Charge Codes", .SetupForm = "frmRoomChargeCodes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.RoomChargeService)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomMediaChargeCodes, .Description = "Room Media Charge Codes", .SetupForm = "frmRoomMediaChargeCodes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eReasonRoomMediaCode)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramSeatNames, .Description = "Seat Names", .SetupForm = "frmSeatNames", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.SeatNames)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTAJobCodes, .Description = "Job Codes", .SetupForm = "frmTAJobCodes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.StaffJob)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTableStatusCodes, .Description = "Table Status Codes", .SetupForm = "frmTableStatusCodes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eTableStatusCode)})
        ' Track Names filters on eGiftCardNames, which has the same value 15 as TrackNames.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTrackNames, .Description = "Track Names", .SetupForm = "frmTrackNames", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eGiftCardNames)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramVoidReasons, .Description = "Void Reasons", .SetupForm = "frmVoidTransactionReasons", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.eVoidTransaction)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomSiteIds, .Description = "Room Site IDs", .SetupForm = "frmRoomSiteIDS", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "ReasonType=" & CInt(eReasonCodes.RoomSiteIDS)})
        ' ReasonNo is the offset column, so an offset here is a reason number, and a number only
        ' identifies a row together with ReasonType.
        m_szOffsetField = "ReasonNo"
    End Sub

    ''' <summary>The key of a reason in the cache, as the programming screens pass it to RemoveCacheRec: "type:number".</summary>
    Private Shared Function CacheKey(ByVal eType As eReasonCodes, ByVal lReasonNo As Long) As String
        ' Joins the kind's number and the reason number: eType RoomChargeCode (4) with reason 12
        ' gives "4:12". The kind is part of the key because numbers repeat across kinds.
        Return CInt(eType) & ":" & lReasonNo
    End Function

    Public Overrides Sub Cache()
        ' Loads the shared cache that FindCache and SortedCache read.
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Empties the whole cache rather than one entry; objKey is not looked at, so any key, even
        ' one not in "type:number" form, has the same effect.
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal eType As eReasonCodes, ByVal lReasonNo As Long) As cReasonCodesRec
        ' Looks up by the same "type:number" key the cache was built with, so the kind and the
        ' number must both match.
        Return m_objCache.Find(CacheKey(eType, lReasonNo))
    End Function

    ''' <summary>Every reason of a kind, disabled ones too, by number.</summary>
    Public Function GetCacheArray(ByVal eType As eReasonCodes) As SortedList
        ' Same as SortedCache with bIncludeDisabled True; the SortedList maps reason number to
        ' cReasonCodesRec.
        Return SortedCache(eType, True)
    End Function

    ''' <summary>The reasons of a kind by number; disabled ones only with bIncludeDisabled.</summary>
    Public Function SortedCache(ByVal eType As eReasonCodes, ByVal bIncludeDisabled As Boolean) As SortedList
        ' Builds a fresh list on each call by scanning every cached reason of every kind. Adding
        ' to or removing from the result leaves the cache alone, though the records in it are the
        ' cached ones.
        Dim colRecs As New SortedList
        For Each objRec As cReasonCodesRec In m_objCache.Items.Values
            ' Keyed by the Long reason number, so the list is in number order; assigning through
            ' the indexer instead of Add means a second record with the same number replaces the
            ' first rather than throwing.
            If objRec.m_eType = eType AndAlso (bIncludeDisabled OrElse Not objRec.m_bDisabled) Then colRecs(objRec.m_lCodeNo) = objRec
        Next
        Return colRecs
    End Function

    ''' <summary>How many reasons of a kind are enabled.</summary>
    Public Function CacheCount(ByVal eType As eReasonCodes) As Integer
        ' Counts only enabled reasons and builds the whole sorted list to do it; three refund
        ' reasons with one disabled give 2.
        Return SortedCache(eType, False).Count
    End Function

    ''' <summary>Opens the row of a reason; True when it exists.</summary>
    Public Overloads Function Find(ByVal eType As eReasonCodes, ByVal lReasonNo As Long, ByVal bReadOnly As Boolean) As Boolean
        ' Parameters @p0 and @p1 take the kind as an Integer and the number. The result is True
        ' only when the query succeeds and returns a row, and the recordset is left open on that
        ' row, writable only when bReadOnly is False.
        Return Query("SELECT * FROM " & TableName & " WHERE ReasonType=@p0 AND ReasonNo=@p1", bReadOnly, CInt(eType), lReasonNo) AndAlso Not EOF
    End Function

    ''' <summary>Writes a reason's text and state, adding it when it is new.</summary>
    Public Function UpdateReason(ByVal eType As eReasonCodes, ByVal lReasonNo As Long, ByVal szDescription As String, ByVal bDisabled As Boolean) As Boolean
        ' Opened writable so that a row it finds can be edited in place; a new row gets its two
        ' key fields, while an existing one keeps its own.
        If Find(eType, lReasonNo, False) Then
            Edit()
        Else
            AddNew()
            SetFields("ReasonType", CInt(eType))
            SetFields("ReasonNo", lReasonNo)
        End If
        ' Only Description and Disabled are written, so an existing row's ItemData and ItemData2
        ' stay as they were.
        SetFields("Description", szDescription)
        SetFields("Disabled", bDisabled)
        ' The result is kept before Close. The cache is emptied even when Update fails, so it does
        ' not keep the old text.
        Dim bOK As Boolean = Update()
        Close()
        m_objCache.Clear()
        Return bOK
    End Function

    ''' <summary>Lists the enabled reasons of a kind (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal eType As eReasonCodes, ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' Disabled reasons are left out, and the rest follow the none entry in reason number
        ' order.
        For Each objRec As cReasonCodesRec In SortedCache(eType, False).Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lCodeNo)
        Next
    End Sub

    ''' <summary>Lists the reasons of a kind to pick from (number and text, ItemData the number); returns how many.</summary>
    Public Function InitListView(ByVal objList As CustomControl.RoundedListview, ByVal eType As eReasonCodes, ByVal bHideDisabled As Boolean, Optional ByVal objTransItem As cTransItem = Nothing) As Integer
        objList.ClearItems()
        ' bHideDisabled is inverted because SortedCache asks whether to include disabled reasons.
        Dim colRecs As SortedList = SortedCache(eType, Not bHideDisabled)
        For Each objRec As cReasonCodesRec In colRecs.Values
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            ' Column 1 shows the number and column 2 the text; ItemData and ItemData2 carry the
            ' same values, so a pick can be read back without the cache.
            objItem.SetItem(1, 1, objRec.m_lCodeNo)
            objItem.SetItem(2, 1, objRec.Description)
            objItem.ItemData = objRec.m_lCodeNo
            objItem.ItemData2 = objRec.Description
            objList.AddItem(objItem)
        Next
        ' Returns 0 for a kind with no reasons, leaving the list empty.
        Return colRecs.Count
    End Function
    ' The kind of a reason code (its ReasonType); the names of one kind share its value.
    Public Enum eReasonCodes
        ' Refund reasons
        Refund = 1
        ''' <summary>
        ''' Several names share each value, so they are interchangeable in code and in comparisons:
        ''' Refund and RefundReasons both stand for kind 1. ToString on a value may give any one of
        ''' its names.
        ''' </summary>
        RefundReason = 1
        RefundReasons = 1
        ReasonForPayment = 1
        eReturn = 1
        e_ReasonCodeType_Refunds = 1
        ' No sale reasons
        NoSale = 2
        NoSaleReasonCodes = 2
        e_ReasonCodeType_NoSales = 2
        ' Complimentary (discount) reasons
        Complimentary = 3
        enumCompliments = 3
        eDiscountReasonsAdjustment = 3
        ' Room charge codes of items
        RoomChargeCode = 4
        RoomChargeService = 4
        ReasonRoomCharge = 4
        RCT_ROOM_CHARGE_CODES = 4
        ''' <summary>
        ''' DAY_PARTS_BREAKFAST, eEodCodes and eMewsCode are also kind 4, so rows stored under any
        ''' of them appear in the same list as room charge codes.
        ''' </summary>
        DAY_PARTS_BREAKFAST = 4
        RSN_ROOM_CHARGE_CODE_ITEM = 4
        REASON_SALE_RC = 4
        SalesItemCodes = 4
        eEodCodes = 4
        eMewsCode = 4
        ' Job codes
        JobCode = 5
        eJobCode = 5
        eJobs = 5
        enJobCodes = 5
        StaffJob = 5
        eRCJobTypes = 5
        eTAJobTypeReasons = 5
        ' Adjustment reasons
        EquationAdjustment = 6
        ADJUSTMENT_REASON_CODE = 6
        AdjustmentReasonCodes = 6
        RCT_ADJUSTMENT_REASON = 6
        ' Credit refusal reasons
        eCreditRefusalReasons = 7
        RefusalTimeOut_7 = 7
        ' Paid out reasons
        PayOut = 8
        PaidOut = 8
        egrcPaidOutReasons = 8
        ' Paid in reasons
        PayIn = 9
        PaidIn = 9
        PaidInReason = 9
        ' Error correct reasons
        ErrorCorrectReason = 10
        ErrorCorrectionReason = 10
        ErrorCorrectItem = 10
        ReasonErrorCorrect = 10
        ''' <summary>
        ''' VoidReasonCode is 10, the error correct kind, not 11, which is used for void
        ''' transactions.
        ''' </summary>
        VoidReasonCode = 10
        ' Void transaction reasons
        VoidTransReason = 11
        eVoidTransaction = 11
        eVoid = 11
        e_ReasonCodeType_PostVoid = 11
        ' KP messages
        KPMessage = 12
        KP_MESSAGES = 12
        eKpMessages = 12
        ' Room site IDs
        RoomSiteIDS = 13
        RoomSiteIDCodes = 13
        RSN_ROOM_SITE_ID = 13
        eNonRoomSiteId = 13
        eNonRoomSalesPostingCode = 13
        eNonRoomSalesPostedToRooms = 13
        ' Seat names
        SeatNames = 14
        eFixedSeatDesc = 14
        ' Track names
        TrackNames = 15
        eGiftCardNames = 15
        eEnterTrackName = 15
        ' Wastage reasons
        Wastage = 16
        eWASTAGE = 16
        eWastageReasonCodes = 16
        ' KV ticket types
        eKVTicketType = 17
        KVTicketTypes = 17
        ' Table and course status codes
        eTableStatusCode = 18
        eReservationStatusCodes = 18
        eCourseStatus = 18
        ' Customer validation reasons
        eCustomerValidation = 19
        ' Room charge codes of medias
        eReasonRoomMediaCode = 20
        RSN_PAID_OUT_MEDIA = 20
        eMediaCodes = 20
        ePaymentMedia = 20
        REASON_PMS_CHARGE = 20
        ' PLU quantity adjustment reasons
        PLUAdjustment = 21
        PLUADJUSTMENTSREASONS = 21
        StockAdjust = 21
        ReducePLU_21 = 21
        ' Logoff reasons
        e_ReasonCodeType_Logoff = 22
        ' Manager override reasons
        e_ReasonCodeType_Mgrovr = 23
        ' Coupon reasons
        e_ReasonCodeType_Coupons = 24
        ' Exception reasons
        e_ReasonCodeType_Exception = 25
        ' Rain reasons
        e_ReasonCodeType_Rain = 26
        ' Guest types
        e_ReasonCodeType_GuestType = 27
        ' Transfer within batch reasons
        e_ReasonCodeType_TransferWithinBatch = 28
    End Enum

    Public Function DeleteReason(ByVal eType As eReasonCodes, ByVal lReasonNo As Long) As Boolean
        ' The cache is emptied before the delete and stays empty even if the delete fails; True
        ' means the statement ran, not that a row existed.
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE ReasonType=@p0 AND ReasonNo=@p1", False, CInt(eType), lReasonNo)
    End Function

End Class
