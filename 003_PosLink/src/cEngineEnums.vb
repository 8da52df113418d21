''' <summary>
''' Engine enumerations are grouped in one module. Every enum starts at 0, and several declare alias
''' members that share another member's value, so equality and Select Case checks treat both names
''' as the same value.
''' </summary>
Public Module EngineEnums
Public Enum eMode As Short
    eNONE
    eMenu
    eSalesMode
    eReportMode
    eTablePlan
    ePaymentScreen
    eProgramMode

    ''' <summary>
    ''' By position, eNONE is 0 and eProgramMode is 6; the numbering then jumps to 8, so 7 has no
    ''' name.
    ''' </summary>
    eSplitBill = 8
    eCondmentMode = 9
    eTablePlanSignedOff = 10

    eAdjustmentRewards = 11
    ePluOptions = 12
    eEmployeeRewards = 13
    eShowAdjustments = 14
    ''' <summary>
    ''' eTablePlanMode is an alias for eTablePlan (4), and numbering resumes explicitly at 15 for
    ''' eKioskMode.
    ''' </summary>
    eTablePlanMode = eTablePlan
    eKioskMode = 15
    eStartUp = 16
    eTableManagementMode = 17
    eTableTransfer = 18
End Enum


Public Enum eNumRetCode As Short
    ResultOK
    ResultError
    AppKill
    ''' <summary>
    ''' OK and Success both equal ResultOK (0), so a check against any of the three names matches
    ''' the same result.
    ''' </summary>
    OK = ResultOK
    Success = ResultOK
End Enum
Public Enum eNetStatus As Short
    eOFFLINE
    eOnComms
    eOffComms
End Enum

Public Enum EnumJournalSelectMode As Short
    None
    eKPHoldUnhold
    ''' <summary>
    ''' eNone shares None's value of 0.
    ''' </summary>
    eNone = None
End Enum


Public Enum EnumPluSelectMode As Short
    ''' <summary>
    ''' After None = 0 the members count up by position, so ShowVariants is 12.
    ''' </summary>
    None = 0
    DisableItem
    EnableItem
    SetPluStockQty
    DeductPluStockQty
    PriceOveride
    PriceCheck
    PluInfo
    EditPlu
    ChangePrintGroup
    NutritionInfo
    AllocatePLU
    ShowVariants
End Enum


Public Enum eRefLookupType As Short
    Description = 0
    InternalRef = 1
    Reference = 2
End Enum
Public Enum eContainterForm As Short
    ''' <summary>
    ''' Explicit values 0 to 18 fix each member's number no matter how the members are ordered.
    ''' </summary>
    eNone = 0
    eSplitBill = 1
    eSplitBillAdvanced = 2
    eReOrderItems = 3
    eCompItems = 4
    eWebBrowse = 5
    eCreateBillFromSeats = 6
    eBusinessSheet = 7
    eEditTablePlan = 8
    eEditSeatingAreaPrinterRedirect = 9
    eStockTaking_EnterCount = 10
    eShowWebOrders = 11
    eShowWastageRecord = 12
    eShowWaitingList = 13
    eShowKitchenOrders = 14
    eShowKioskOrders = 15
    eReservationPreBookings = 16
    eSplitBillBySeat = 17
    eShowInStoreOrders = 18
End Enum

Public Enum eTablePlanFunctionView
    eFunctionBar = 0
    eBookings = 1
    eNextFreeTables = 2
End Enum

Public Enum eNumConnectResult
    eOK
    eAbort
    eErrorButContinue
    ''' <summary>
    ''' eResultOK is an alias for eOK (0).
    ''' </summary>
    eResultOK = eOK
End Enum

Public Enum eNumMainMenuOptions
    eNONE
    eLockTerminal
    eClockOn
    eSalesMode
    eReports
    eProgramming
    eExit
    eShutdown
    eBreakInOut
    eRemoteSupport
    eSupportBox
    eAccessTeamviewer
End Enum

Public Enum eStockNetPosCommands
    eNone
    eSendBackProg
    eExecSql
    eResendSalesData
    eSendProgramViaEmail
    eResendJournalData
End Enum

Public Enum eRoomsCommsStagePostItems As Short
    ''' <summary>
    ''' Both rooms stage enums number logon 0, the middle stage 1 and logoff 2, so the stages step
    ''' up in that order.
    ''' </summary>
    eLogon
    ePostItems
    eLogoff
End Enum

Public Enum eRoomsCommsStageGetNames As Short
    eLogon
    eGetnames
    eLogoff
End Enum

Public Enum eLoyaltyConfimOption
    eDefault
    eAlwaysShow
    eNeverShow
End Enum

Public Enum eUseRewardType
    eUnknown
    eRedeemPoints
    eRedeemLoyaltyReward
    eRedeemStamp
    eRedeemLoyaltyAdjustment
    eRedeemPepperReward
    eRedeem5LoyaltyReward
    eRedeemEmployeeReward
    eRedeemEagleEyeReward
End Enum

End Module
