Public Class cClerkSecurityRec

    Public m_bAllowAdjustmentOverride As Boolean
    Public m_bAllowedErrorCorrect As Boolean
    Public m_bAllowedErrorCorrectAllItems As Boolean
    Public m_bAllowedProgramExit As Boolean
    Public m_bAllowedProgramMode As Boolean
    Public m_bAllowedRefund As Boolean
    Public m_bAllowedSalesMode As Boolean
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
    Public m_bCompulsoryClerkCovers As Boolean
    Public m_bCompulsoryTabCovers As Boolean
    Public m_bCompulsoryTableCovers As Boolean
    Public m_bIgnoreTerminalRestriction As Boolean
    Public m_bLockClerkToTables As Boolean
    Public m_bLockClerkToTabs As Boolean
    Public m_bLogoffClerkAfterSale As Boolean
    Public m_bOverrideDepositDayRestrictions As Boolean
    Public m_bOverrideEmployeeBalance As Boolean
    Public m_bOverrideErrorCorrectSecondsRestriction As Boolean
    Public m_bOverrideMinMaxMediaTender As Boolean
    Public m_bPinEntryLogonDisabled As Boolean
    Public m_bStoreSendDoesNotLogoffClerk As Boolean
    Public m_bXferTableTabAutoStoreSends As Boolean
    Public m_lKeyboardLevel As Long
    Public m_lPriceLevel As Long
    Public m_lSecurityLevel As Long

End Class
