' Nested result, record and enum types for the client's operations. Most result classes pair an
' error flag and message with a payload such as a transaction, a record array or a status code.
' cSetAdvancedPLUStockQtyData works the other way: callers call AddItem once per entry, which
' grows its item array, and HasData tells whether anything was added. Several enums give one
' numeric value many names, some set through implicit numbering, so two names that look different
' can compare equal.
Partial Public Class cTCPClient2

    ''' <summary>
    ''' Being a Structure, assigning a TrackResult copies every field, but objTrans is a class
    ''' reference, so both copies still point at one cTransaction.
    ''' </summary>
    Public Structure TrackResult

        Public bHasASuspendedSale As Boolean
        Public bLocalTrack As Boolean
        Public bNewTransCreated As Boolean
        Public EFTLockedOnECR As Integer
        ''' <summary>
        ''' OK, SUCESS and eFound are all 0. The success name kTrackFound is 4, so a test against OK
        ''' does not match it.
        ''' </summary>
        Public eReturn As cTCPClient2.eNumTrackResultReturnCodes
        Public lFileSize As Long
        Public lItemsOnTrack As Long
        Public LockedOnEcr As Integer
        Public LockedToClerk As Long
        Public objTrans As cTransaction
        Public szError As String
        Public szFileName As String
        Public szSentToKPs As String
        Public szSentToKVs As String
        Public TrackDescription As String

        ''' <summary>
        ''' Read-only view of the public LockedToClerk field; writes still go straight to the field.
        ''' </summary>
        Public ReadOnly Property TrackLockedToClerk() As Long
            Get
                Return LockedToClerk
            End Get
        End Property
    End Structure

    Public Class cCashDecRequiredResult

        Public m_bCashDecRequired As Boolean
        Public m_objEcrRec As cECRRec
    End Class

    Public Class cChangeTransactionGUIDResult

        Public m_bCancel As Boolean
        Public m_bError As Boolean
        Public m_bLocal As Boolean
        Public m_szError As String
    End Class

    Public Class cGetAdvancedPLUOpeningBalances

        Public m_arrItems As cPluStockQtyBalance.cPluStockQtyBalanceRec()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cGetAdvancedPLUStockQtyResult

        Public m_bError As Boolean
        Public m_dBalance As Double
        Public m_dLastProductionQty As Double
        Public m_dPrevBalance As Double
        Public m_dQuantityMade As Double
        Public m_dtLastProductionDate As Date
        Public m_dTotalAdjustments As Double
        Public m_dTotalSold As Double
        Public m_dTotalWasted As Double
        Public m_szError As String

        ''' <summary>
        ''' Returns m_dBalance alone and adds none of the other totals. With m_dBalance 10 and
        ''' m_dTotalSold 3, TotalBalance is 10.
        ''' </summary>
        Public ReadOnly Property TotalBalance() As Double
            Get
                Return m_dBalance
            End Get
        End Property
    End Class

    Public Class cGetInstoreTransactionResult

        Public m_bError As Boolean
        Public m_objTransaction As cTransaction
        Public m_szError As String
    End Class

    Public Class cGetKioskTransactionResult

        Public m_bError As Boolean
        Public m_objTransaction As cTransaction
        Public m_szError As String
    End Class

    Public Class cGetRandomCodesResult

        Public m_arrCodes As String()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cGetReceiptsListResult

        Public m_arrGotKeys As Hashtable
        Public m_arrResults As ArrayList
        Public m_bError As Boolean
    End Class

    Public Class cGetReportFileResult

        ''' <summary>
        ''' A new instance has m_bOK False, so a result nobody filled in reads as not OK.
        ''' </summary>
        Public m_bOK As Boolean
        Public m_szFileName As String
    End Class

    Public Class cGetTrackForBillPrintResult

        Public m_bError As Boolean
        Public m_objTrans As cTransaction
        Public m_szError As String
    End Class

    Public Class cInStoreOrdersTillRec

        Public m_arrRecords As cInStoreOrders.cInStoreOrdersRec()
        Public m_bError As Boolean
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    Public Class cInitTerminalResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cKioskOrdersTillRec

        Public m_arrRecords As cKioskOrders.cKioskOrdersRec()
        Public m_bError As Boolean
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    Public Class cOpenPortResult

        Public m_ePaperStatus As Integer
        Public m_eResult As cTCPClient2.eComPortStatus
        Public m_szError As String
    End Class

    Public Class cPlayLinkCheckinRec

        Public m_arrRecords As cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec()
        Public m_bError As Boolean
        Public m_eStatus As cPlayLinkBookingsHead.eStatus
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    Public Class cPostToRoomResult

        Public m_bError As Boolean
        Public m_szErrorDesc As String
        Public m_szReference As String
        ''' <summary>
        ''' Stays Nothing until assigned. GetFolios hands back this same array, not a copy, so edits
        ''' to its elements show up here.
        ''' </summary>
        Public m_arrFolios As cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult()

        ''' <summary>The folios the posting went to.</summary>
        Public Function GetFolios() As cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult()
            Return m_arrFolios
        End Function
    End Class

    Public Class cRemoveWaitingListResult

        Public m_arrRecords As cRemoveWaitingListResult()
        Public m_bDeleted As Boolean
        Public m_bError As Boolean
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    Public Class cRoomInfoResult

        Public m_arrGuestInfo As cExternalDeviceRoomComms.cRoomResult.cRoomGuest()
        Public m_bError As Boolean
        Public m_szErrorDesc As String
        Public m_szRoomNo As String
    End Class

    Public Class cSaveReceiptResult

        Public m_bSent As Boolean
    End Class

    Public Class cSetAdvancedPLUStockQtyData

        ''' <summary>
        ''' Starts as Nothing and grows by exactly one slot on each AddItem call.
        ''' </summary>
        Public m_arrItems As cTCPClient2.cSetAdvancedPLUStockQtyData.cAdvancePLUStockItem()

        Public ReadOnly Property HasData() As Boolean
            Get
                ' False both when no item was ever added (Nothing) and when the array has zero
                ' length, so callers need only this check.
                Return m_arrItems IsNot Nothing AndAlso m_arrItems.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' Builds a new item from the arguments and adds it at the end, so items keep the order
        ''' they were added in. eKeyboardChange is 0 when not passed.
        ''' </summary>
        Public Sub AddItem(ByVal eType As ePLUItemType, ByVal dtDate As Date, ByVal lPLUNo As Long, ByVal dQty As Double, ByVal lReasonCode As Long, ByVal dBuffer As Double, Optional ByVal eKeyboardChange As Integer = 0)
            Dim objItem As New cAdvancePLUStockItem
            objItem.m_eType = eType
            objItem.m_dtDate = dtDate
            objItem.m_lPLUNo = lPLUNo
            objItem.m_dQty = dQty
            objItem.m_lReasonCode = lReasonCode
            objItem.m_dBuffer = dBuffer
            objItem.m_eKeyboardChange = eKeyboardChange
            ' First call: m_arrItems is Nothing, so iCount is 0 and ReDim Preserve m_arrItems(0)
            ' makes a one-element array, filled at index 0. With three items, iCount is 3 and
            ' ReDim (3) gives four slots, filled at index 3. Preserve keeps the earlier items.
            Dim iCount As Integer = If(m_arrItems Is Nothing, 0, m_arrItems.Length)
            ReDim Preserve m_arrItems(iCount)
            m_arrItems(iCount) = objItem
        End Sub

        Public Class cAdvancePLUStockItem

            Public m_dBuffer As Double
            Public m_dQty As Double
            Public m_dtDate As Date
            Public m_eKeyboardChange As Integer
            Public m_eType As cTCPClient2.cSetAdvancedPLUStockQtyData.ePLUItemType
            Public m_lPLUNo As Long
            Public m_lReasonCode As Long
        End Class

        ''' <summary>
        ''' Numbered in declaration order: Adjustment 0, ePlu 1, PLUAlternativePSI 2,
        ''' PriceLookupCode 3, Wasted 4. An item whose type is never set reads as Adjustment.
        ''' </summary>
        Public Enum ePLUItemType
            Adjustment
            ePlu
            PLUAlternativePSI
            PriceLookupCode
            Wasted
        End Enum

    End Class

    Public Class cSetTrackOwnerResult

        Public m_bOK As Boolean
        Public m_szError As String
    End Class

    Public Class cSteltronicOrdersTillRec

        Public m_arrRecords As cSteltronicOrdersHead.cSteltronicOrdersHeadRec()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cStoreTrackResult

        Public m_eErrorCode As cTCPClient2.cStoreTrackResult.eNumErrorCodes
        Public m_lLongData As Long
        Public m_szError As String

        ''' <summary>
        ''' eErrorNone, eOK and eSucess are all 0, so a new result with an unset m_eErrorCode
        ''' already compares equal to each of them.
        ''' </summary>
        Public Enum eNumErrorCodes
            eErrorNone = 0
            eOK = 0
            eSucess = 0
            eFailed = 1
            eStoreLocalModifiedLocally = 2
        End Enum

    End Class

    Public Class cUpdateInStoreOrderResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cUpdateKioskOrderResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cUpdatePlayLinkRecordResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cWaitingListTillRec

        Public m_arrRecords As cWaitingList.cWaitingListRec()
        Public m_bError As Boolean
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    Public Class cWasteageTillRec

        Public m_arrRecords As cWastageBookHead.cWastageBookHeadRec()
        Public m_bError As Boolean
        Public m_iTerminalNo As Integer
        Public m_szError As String
    End Class

    ' A port the open functions opened (ePortOpen, eConnected) is the OK the print paths test; 0 is not opened.
    Public Enum eComPortStatus
        ''' <summary>
        ''' eOk, OK, eComOpen, eComPortOpen, eConnected and ePortOpen are all 9, so any one of these
        ''' names matches an open port.
        ''' </summary>
        eOk = 9
        OK = 9
        eBusy = 1
        eComOpen = 9
        eComPortOpen = 9
        eConnected = 9
        eError = 5
        ''' <summary>
        ''' Takes 6 as the next value after eError 5. ePortNotFound and eComPortNotFound alias it,
        ''' so they are 6 too.
        ''' </summary>
        eNoSuchPort
        ePortFailedToOpen = 15
        ePortNotFound = eNoSuchPort
        ePortOpen = 9
        ePortOpened = ePortOpen
        ePrinterNotReady = 11
        eTerminalNotfound = 13
        NotInNetwork = 13
        ''' <summary>
        ''' Follows NotInNetwork 13, so it is 14. eTerminalNotfound is also 13, equal to
        ''' NotInNetwork.
        ''' </summary>
        NotInstalled
        ''' <summary>
        ''' Follows NotInstalled 14, so it is 15, the same as ePortFailedToOpen. The two compare
        ''' equal and cannot be told apart.
        ''' </summary>
        OpenFailure
        PrinterNotReady = ePrinterNotReady
        eComPortBusy = eBusy
        eComPortNotFound = eNoSuchPort
    End Enum

    Public Enum eNumTrackResultReturnCodes
        OK = 0
        SUCESS = 0
        eFound = OK
        eResultAlreadyOpenOnOtherECR = 2
        eResultCantReadFromTrackmasterFile = 3
        ''' <summary>
        ''' Implicit numbering after 3 makes this 4, eResultMultipleSuspendedSales 5 and
        ''' eResultNoTrackFile 6. The k-prefixed aliases take those same values.
        ''' </summary>
        eResultGoodResult
        eResultMultipleSuspendedSales
        eResultNoTrackFile
        ''' <summary>
        ''' FAIL 7, kTrackAlreadyOpenLocal 9 and UNKNOWN 13 are explicit, so 8, 10, 11 and 12 have
        ''' no name.
        ''' </summary>
        FAIL = 7
        kMultiEntries = eResultMultipleSuspendedSales
        kTrackAlreadyOpenLocal = 9
        kTrackFound = eResultGoodResult
        ''' <summary>
        ''' Equals 2, so a login refusal cannot be told apart from a track already open on another
        ''' ECR.
        ''' </summary>
        kTrackLoginNotAllowed = eResultAlreadyOpenOnOtherECR
        kTrackRecordNotFound = eResultNoTrackFile
        UNKNOWN = 13
    End Enum

    Public Enum eTABreakType
        ''' <summary>
        ''' A field of this type that is never set holds 0, which reads as eNone, meaning no break.
        ''' </summary>
        eNone = 0
        eBreakIn = 1
        eBreakOut = 2
    End Enum

    Public Enum eTALogonType
        ''' <summary>
        ''' As with the break type, an unset logon-type value reads as eNone, since 0 is the
        ''' language default.
        ''' </summary>
        eNone = 0
        eAuto = 1
        eClockOff = 2
        eClockOn = 3
        eLogOn = 4
        eLogOnChecked = 5
    End Enum

End Class
