''' <summary>A security level: what a clerk with it may do (the Flags1 to Flags4 bits that cClerkSecurity names) and where it starts.</summary>
Public Class cClerkSecurityRec

    ''' <summary>
    ''' Each m_b field below is set by InitFromDatabase through reflection, found by "m_b" plus its
    ''' entry in cClerkSecurity.FLAG_NAMES. A field renamed here without changing that entry makes
    ''' GetField return Nothing and SetValue throw.
    ''' </summary>
    Public m_bAllowAdjustmentOverride As Boolean
    Public m_bAllowedErrorCorrect As Boolean
    Public m_bAllowedErrorCorrectAllItems As Boolean
    Public m_bAllowedProgramExit As Boolean
    Public m_bAllowedProgramMode As Boolean
    Public m_bAllowedRefund As Boolean
    Public m_bAllowedReportMode As Boolean
    Public m_bAllowedSalesMode As Boolean
    Public m_bAllowedToOpenAnyTableInAnyArea As Boolean
    Public m_bAllowedToSelectLocalMode As Boolean
    Public m_bAllowEftBillRelease As Boolean
    Public m_bAllowErrorCorrectAfterSubTotal As Boolean
    Public m_bAllowErrorCorrectServiceCharge As Boolean
    Public m_bAllowErrorCorrectStoredItems As Boolean
    Public m_bAllowincreaseTrackSpendLimit As Boolean
    Public m_bAllowKioskManagement As Boolean
    Public m_bAllowMaxQtyCoversOverride As Boolean
    Public m_bAllowNegativeSale As Boolean
    Public m_bAllowReportsWithOpenTracks As Boolean
    Public m_bAllowRoomsCreditLimitOverride As Boolean
    Public m_bAllowUnlockTerminal As Boolean
    Public m_bAllowZeroBalanceSale As Boolean
    Public m_bAuthoriseBreaks As Boolean
    Public m_bClerkLogonLoadsTablePlan As Boolean
    Public m_bClockOnClockOffOnly As Boolean
    Public m_bCompulsoryClerkCovers As Boolean
    Public m_bCompulsorySeatingArea_OnClerks As Boolean
    Public m_bCompulsorySeatingArea_OnTables As Boolean
    Public m_bCompulsorySeatingArea_OnTabs As Boolean
    Public m_bCompulsoryTabCovers As Boolean
    Public m_bCompulsoryTableCovers As Boolean
    Public m_bCompulsoryTrackName_OnClerks As Boolean
    Public m_bCompulsoryTrackName_OnTables As Boolean
    Public m_bCompulsoryTrackName_OnTabs As Boolean
    Public m_bDisableTableTransferMerge As Boolean
    Public m_bIgnoreTerminalRestriction As Boolean
    Public m_bLockClerkToTables As Boolean
    Public m_bLockClerkToTabs As Boolean
    Public m_bLogoffClerkAfterSale As Boolean
    Public m_bMenuSignonLoadsSalesScreen As Boolean
    Public m_bOverrideDepositDayRestrictions As Boolean
    Public m_bOverrideEmployeeBalance As Boolean
    Public m_bOverrideErrorCorrectSecondsRestriction As Boolean
    Public m_bOverrideMinMaxMediaTender As Boolean
    Public m_bPinEntryLogonDisabled As Boolean
    Public m_bShowShutDownOnMainPage As Boolean
    Public m_bStoreSendDoesNotLogoffClerk As Boolean
    Public m_bXferTableTabAutoStoreSends As Boolean
    ''' <summary>
    ''' The floor plan, keyboard and price level come straight from their own columns, not from flag
    ''' bits.
    ''' </summary>
    Public m_lFloorPlan As Long
    Public m_lKeyboardLevel As Long
    Public m_lPriceLevel As Long
    ''' <summary>
    ''' This is the key under which cClerkSecurity caches the record.
    ''' </summary>
    Public m_lSecurityLevel As Long
    Public m_szDescription As String = String.Empty

    ''' <summary>Reads the level, and each permission from the bit of its flags column that cClerkSecurity names it at.</summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSecurityLevel = objRs.LongValue("SecurityLevel")
        m_szDescription = objRs.StringValue("Description")
        m_lKeyboardLevel = objRs.LongValue("KeyboardLevel")
        m_lPriceLevel = objRs.LongValue("PriceLevel")
        m_lFloorPlan = objRs.LongValue("FloorPlan")
        ' One pass per flags column, Flags1 to Flags4. The fourth name list is empty, so Flags4 is
        ' read but sets no field.
        For iFlags As Integer = 0 To cClerkSecurity.FLAG_NAMES.Length - 1
            Dim lFlags As Long = objRs.LongValue("Flags" & (iFlags + 1))
            ' iBit counts from 1 because the first name in each list is bit 1. For example,
            ' OverrideMinMaxMediaTender is the fourth name of the third list, so it comes from bit
            ' 4 of Flags3.
            For iBit As Integer = 1 To cClerkSecurity.FLAG_NAMES(iFlags).Length
                ' GetField matches names by case, so each field's spelling (such as
                ' m_bAllowincreaseTrackSpendLimit) must equal its FLAG_NAMES entry exactly.
                GetType(cClerkSecurityRec).GetField("m_b" & cClerkSecurity.FLAG_NAMES(iFlags)(iBit - 1)).SetValue(Me, BitSet(lFlags, iBit))
            Next
        Next
    End Sub

    ''' <summary>The keyboard a clerk with this level starts on (0 for the terminal's own).</summary>
    Public Function KeyboardLevel(ByVal objEcr As cECRRec) As Long
        ' Returns the column value that InitFromDatabase stored, as is.
        Return m_lKeyboardLevel
    End Function

End Class
