' Handles a key press that switches to the table reservation keyboard. The engine first resets its
' PLU select mode against the current journal. It then hands the transaction and key offset to
' InitTableReservationKeyboard and passes that result straight back to the caller.
Imports System.Data.SqlClient
Imports CashDrawerNS.cCashDrawer
Imports CustomControl.CustomJournal
Imports CustomControl.CustomKeyboard
Imports PosLink.cClientData
Imports PosLink.cClocking
Imports PosLink.cDisplayStack
Imports PosLink.cDriverPollEnable
Imports PosLink.cEnums
Imports PosLink.cEodReports
Imports PosLink.cFixedFloat
Imports PosLink.cGlobalVariables
Imports PosLink.cPaFs
Imports PosLink.cParameters
Imports PosLink.cPluSelectMode
Imports PosLink.cRootGroupData
Imports PosLink.cStockApi
Imports PosLink.cSystemFileFunctions
Imports PosLink.cTableManagerData
Imports PosLink.cTableReservation
Imports PosRest
Imports PosLink.cTransaction
Imports PosLink.cTransactionData
Imports PosLink.cDiscounts
Imports EposDatabase.cCashDrawer
Imports CustomControl
Imports EposDatabase.Database_Access_Layer
Imports EposDatabase.Database_Access_Layer.Database_DataSets
Imports EposDatabase.Support_Routines_Database
Imports Utilities


Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' The KEYRETURN_STRUCT returned comes entirely from InitTableReservationKeyboard; only
    ''' objJournal, objTrans and lKeyOffset feed into it.
    ''' </summary>
    Private Function ReservationKeyboardChange_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objFromKeybard As KeyboardControl, _
                                           ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, _
                                           ByVal bUnattended As Boolean, ByVal lKeyDatabaseID As Long, ByVal lKeyOffset As Long, ByVal szItemData As String, _
                                           ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                           ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT

        ' The reset runs before the reservation keyboard is set up, so the PLU select mode is
        ' reset against this journal first.
        m_objPluSelectMode.Reset(objJournal)

        ' The first argument is always True on this path, and the key offset is forwarded
        ' unchanged.
        Return InitTableReservationKeyboard(True, objTrans, lKeyOffset)

    End Function

End Class
