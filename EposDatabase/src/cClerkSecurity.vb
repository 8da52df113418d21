''' <summary>The clerk security levels: a description, four flags columns of permissions, and a keyboard, price level and floor plan.</summary>
Public Class cClerkSecurity
    Inherits cRecordset

    ''' <summary>
    ''' The permission each bit of Flags1 to Flags4 holds, bit 1 first, by its cClerkSecurityRec field without
    ''' "m_b". A new level starts with Flags1 bits 1-9, 11 and 15 and Flags2 bits 1, 14 and 15 on.
    ''' </summary>
    Friend Shared ReadOnly FLAG_NAMES()() As String = {
        New String() {"AllowedSalesMode", "AllowedProgramMode", "AllowedReportMode", "AllowedProgramExit", "AllowedRefund", "AllowedErrorCorrect",
            "AllowedErrorCorrectAllItems", "AllowErrorCorrectStoredItems", "AllowErrorCorrectAfterSubTotal", "AllowErrorCorrectServiceCharge",
            "AllowZeroBalanceSale", "AllowNegativeSale", "AllowedToSelectLocalMode", "AllowUnlockTerminal", "AllowReportsWithOpenTracks",
            "AllowKioskManagement", "AllowAdjustmentOverride", "AllowMaxQtyCoversOverride", "AllowRoomsCreditLimitOverride",
            "AllowincreaseTrackSpendLimit", "AllowEftBillRelease", "AllowedToOpenAnyTableInAnyArea", "AuthoriseBreaks"},
        New String() {"ClerkLogonLoadsTablePlan", "CompulsoryClerkCovers", "CompulsoryTabCovers", "CompulsoryTableCovers",
            "CompulsoryTrackName_OnClerks", "CompulsoryTrackName_OnTabs", "CompulsoryTrackName_OnTables", "CompulsorySeatingArea_OnClerks",
            "CompulsorySeatingArea_OnTabs", "CompulsorySeatingArea_OnTables", "LockClerkToTables", "LockClerkToTabs", "LogoffClerkAfterSale",
            "MenuSignonLoadsSalesScreen", "ShowShutDownOnMainPage", "StoreSendDoesNotLogoffClerk", "XferTableTabAutoStoreSends",
            "DisableTableTransferMerge", "ClockOnClockOffOnly", "PinEntryLogonDisabled", "IgnoreTerminalRestriction"},
        New String() {"OverrideDepositDayRestrictions", "OverrideEmployeeBalance", "OverrideErrorCorrectSecondsRestriction", "OverrideMinMaxMediaTender"},
        New String() {}}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cClerkSecurityRec)(Function() New cClerkSecurity, Function(objRec) objRec.m_lSecurityLevel, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("ClerkSecurity")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.security, .Description = "Clerk Security", .SetupForm = "frmClerkSecurity", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "SecurityLevel"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lSecurityLevel As Long) As cClerkSecurityRec
        Return m_objCache.Find(lSecurityLevel)
    End Function

    ''' <summary>The security level of the clerk on the terminal, Nothing without a clerk (none, or signed off: no clerk number).</summary>
    Public Function GetClerkSecurity(ByVal objClerk As cClerkRec, ByVal objEcr As cECRRec) As cClerkSecurityRec
        If objClerk Is Nothing OrElse objClerk.ClerkID < 1 Then Return Nothing
        Return FindCache(objClerk.SecurityLevel(objEcr))
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cClerkSecurityRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_szDescription, objRec.m_lSecurityLevel)
        Next
    End Sub

    ''' <summary>Names the bits of one flags column ("Flags1" to "Flags4") on its control.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        Dim arrNames() As String = FLAG_NAMES(CInt(Val(szField.Substring(5))) - 1)
        SetFlagTexts(objFlags, arrNames.Select(Function(szName) System.Text.RegularExpressions.Regex.Replace(szName.Replace("_", " "), "(?<=[a-z])(?=[A-Z])", " ")).ToArray())
    End Sub

End Class
